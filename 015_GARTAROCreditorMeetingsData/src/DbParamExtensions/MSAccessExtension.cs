/*
 * Adapts commands and parameters for OLE DB: command text passes through unchanged, adapters are
 * OleDbDataAdapter, and nullability and date typing are set on the parameter cast to
 * OleDbParameter.
 */
using GARTARO.CreditorMeetings.Data;
using GARTARO.CreditorMeetings.Data.Interfaces;
using GARTARO.DBHelpers;
using System;
using System.Data;
using System.Data.OleDb;

namespace GARTARO.CreditorMeetings.Data.DbParamExtensions
{
    internal class MSAccessExtension : IDbParamExtension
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
            try
            {
                // A parameter that isn't an OleDbParameter casts to null, so the assignment throws
                // and is rethrown wrapped, with an empty message.
                OleDbParameter oleDbParameter = prm as OleDbParameter;
                oleDbParameter.IsNullable = isNullable;
            }
            catch (Exception ex)
            {

                throw new Exception("",ex);
            }
        }

        public void SetParameterDbType(IDbDataParameter prm, DbType prmType)
        {
            // Only DateTime gets OleDbType.Date; other types use the generic DbType setter.
            if (prmType == DbType.DateTime)
            {
                OleDbParameter oleDbParameter = prm as OleDbParameter;
                oleDbParameter.OleDbType = OleDbType.Date;
            }
            else
            {
                prm.DbType = prmType;
            }
        }
    }
}
