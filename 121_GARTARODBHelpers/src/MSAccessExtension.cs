/*
 * OLE DB (MS Access) implementation of IDbParamExtension. It passes SQL text through untouched,
 * returns OleDbDataAdapter instances and gives DateTime parameters OleDbType.Date.
 */
using System;
using System.Data;
using System.Data.OleDb;

namespace GARTARO.DBHelpers
{
    public class MSAccessExtension : IDbParamExtension
    {
        public string FixCommandText(string commandText)
        {
            return commandText;
        }

        public IDbDataAdapter GetAdapter()
        {
            return new OleDbDataAdapter();
        }

        public void SetIsNullable(IDbDataParameter prm, bool isNullable)
        {
            // Any failure, including a non-OLE DB parameter that becomes null after the cast, is
            // rethrown as a plain Exception with an empty message and the cause in InnerException.
            try
            {
                (prm as OleDbParameter).IsNullable = isNullable;
            }
            catch (Exception ex)
            {
                throw new Exception("", ex);
            }
        }

        public void SetParameterDbType(IDbDataParameter prm, DbType prmType)
        {
            if (prmType == DbType.DateTime)
            {
                (prm as OleDbParameter).OleDbType = OleDbType.Date;
                return;
            }

            prm.DbType = prmType;
        }
    }
}
