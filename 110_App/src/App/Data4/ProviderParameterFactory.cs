/*
 * Creates bare parameters for whichever provider DbConnectionManager reports as current, for
 * callers that add the parameters to commands themselves. OleDb is chosen only when the current
 * kind is OleDb, and any other kind gets an Npgsql parameter. Nothing here rewrites command text.
 */
using System.Data;
using System.Data.OleDb;
using System.Runtime.InteropServices;
using Npgsql;

namespace App.Data4
{
    [ComVisible(true)]
    public class ProviderParameterFactory
    {
        public ProviderParameterFactory() { }

        public static IDbDataParameter CreateParameter(string name, object value)
        {
            IDbDataParameter parameter;

            if (DbConnectionManager.GetCurrentConnectionKind() == DbConnectionManager.ConnectionKind.OleDb)
            {
                parameter = _CreateOleDBParameter();
            }
            else
            {
                parameter = _CreateNpgSqlParameter();
            }

            parameter.ParameterName = name;
            parameter.Value = value;

            return parameter;
        }

        /// <summary>
        /// Sets only the name and DbType, without the OleDb date or Npgsql currency adjustments
        /// that DbAdapterHelper applies.
        /// </summary>
        public static IDbDataParameter CreateTypedParameter(string name, DbType type)
        {
            IDbDataParameter parameter;

            if (DbConnectionManager.GetCurrentConnectionKind() == DbConnectionManager.ConnectionKind.OleDb)
            {
                parameter = _CreateOleDBParameter();
            }
            else
            {
                parameter = _CreateNpgSqlParameter();
            }

            parameter.ParameterName = name;
            parameter.DbType = type;

            return parameter;
        }

        /// <summary>
        /// Makes the same provider choice as CreateTypedParameter, then adds Size.
        /// </summary>
        public static IDbDataParameter CreateSizedParameter(string name, DbType type, int size)
        {
            IDbDataParameter parameter = CreateTypedParameter(name, type);

            parameter.Size = size;

            return parameter;
        }

        private static OleDbParameter _CreateOleDBParameter()
        {
            return new OleDbParameter();
        }

        private static NpgsqlParameter _CreateNpgSqlParameter()
        {
            return new NpgsqlParameter();
        }
    }
}
