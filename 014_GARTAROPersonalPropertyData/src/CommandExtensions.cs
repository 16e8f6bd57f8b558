/*
 * Adds a parameter to a command in one call, with its database type set through the supplied
 * helper instead of directly on the parameter.
 */
using System.Data;
using GARTARO.DBHelpers;

namespace GARTARO.PersonalProperty.Data
{
    internal static class CommandExtensions
    {
        /// <summary>
        /// Value is left unset and SourceColumn is recorded, so a data adapter fills the value from
        /// that column of each row it writes.
        /// </summary>
        public static void AddParameterWithoutValue(this IDbCommand cmd, string parameterName, DbType type, int size, string sourceColumn, IDbParamExtension ext)
        {
            IDbDataParameter param = cmd.CreateParameter();
            param.ParameterName = parameterName;
            ext.SetParameterDbType(param, type);
            param.Size = size;
            param.SourceColumn = sourceColumn;
            cmd.Parameters.Add(param);
        }

        /// <summary>
        /// Sets a fixed value and no source column, for commands that are executed directly rather
        /// than through an adapter.
        /// </summary>
        public static void AddParameterWithValue(this IDbCommand cmd, string parameterName, DbType type, object value, IDbParamExtension ext)
        {
            IDbDataParameter param = cmd.CreateParameter();
            param.ParameterName = parameterName;
            param.Value = value;
            ext.SetParameterDbType(param, type);
            cmd.Parameters.Add(param);
        }
    }
}
