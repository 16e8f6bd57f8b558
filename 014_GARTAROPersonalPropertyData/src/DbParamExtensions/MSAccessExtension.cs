/*
 * Adapts commands and parameters for OLE DB: SQL passes through unchanged, and two setters reach
 * OLE DB-specific parameter properties.
 */
using System;
using System.Data;
using System.Data.OleDb;
using GARTARO.DBHelpers;
using GARTARO.PersonalProperty.Data.Interfaces;

namespace GARTARO.PersonalProperty.Data.DbParamExtensions
{
    class MSAccessExtension : IDbParamExtension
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
                // The cast yields null for a parameter that is not an OLE DB one, so the
                // assignment throws and the catch rethrows it wrapped with an empty message.
                var p = prm as OleDbParameter;
                p.IsNullable = isNullable;
            }
            catch (Exception ex)
            {
                throw new Exception("", ex);
            }
        }

        public void SetParameterDbType(IDbDataParameter prm, DbType prmType)
        {
            // DateTime is given OleDbType.Date directly; every other type goes through the generic
            // DbType.
            if (prmType == DbType.DateTime)
            {
                var p = prm as OleDbParameter;
                p.OleDbType = OleDbType.Date;
            }
            else
                prm.DbType = prmType;
        }
    }
}
