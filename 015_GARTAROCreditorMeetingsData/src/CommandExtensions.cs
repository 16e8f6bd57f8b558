/*
 * Extension methods that add a named parameter to an IDbCommand and set its DbType through the
 * connection's IDbParamExtension. One method sets a size and SourceColumn, for commands whose
 * values come from data-row columns; the other sets a fixed Value.
 */
using GARTARO.DBHelpers;
using System.Data;

namespace GARTARO.CreditorMeetings.Data
{
    internal static class CommandExtensions
    {
        /// <summary>
        /// No Value is set; only the SourceColumn links the parameter to a row column.
        /// </summary>
        public static void AddParameterWithoutValue(this IDbCommand cmd, string parameterName, DbType type, int size, string sourceColumn, IDbParamExtension ext)
        {
            var param = cmd.CreateParameter();
            param.ParameterName = parameterName;
            ext.SetParameterDbType(param, type);
            param.Size = size;
            param.SourceColumn = sourceColumn;

            cmd.Parameters.Add(param);
        }

        public static void AddParameterWithValue(this IDbCommand cmd, string parameterName, DbType type, object value, IDbParamExtension ext)
        {
            var param = cmd.CreateParameter();
            param.ParameterName = parameterName;
            param.Value = value;
            ext.SetParameterDbType(param, type);

            cmd.Parameters.Add(param);
        }
    }
}
