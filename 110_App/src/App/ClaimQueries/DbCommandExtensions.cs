/*
 * Adds parameters to a command, setting the database type through the given IDbParamExtension
 * rather than on the parameter itself. AddParameter binds a parameter to a source column with a
 * size, as used for adapter-driven updates. AddParameterWithValue sets a fixed value instead. Both
 * append to Parameters in call order.
 */
using System.Data;

namespace App.ClaimQueries
{
    internal static class DbCommandExtensions
    {

        public static void AddParameter(this System.Data.IDbCommand command, string name,
                                        System.Data.DbType dbType, int size, string sourceColumn, GARTARO.DBHelpers.IDbParamExtension extension)
        {
            IDbDataParameter parameter = command.CreateParameter();
            parameter.ParameterName = name;
            extension.SetParameterDbType(parameter, dbType);
            parameter.Size = size;
            parameter.SourceColumn = sourceColumn;
            command.Parameters.Add(parameter);
        }


        public static void AddParameterWithValue(this System.Data.IDbCommand command, string name,
                                        System.Data.DbType dbType, object value, GARTARO.DBHelpers.IDbParamExtension extension)
        {
            IDbDataParameter parameter = command.CreateParameter();
            parameter.ParameterName = name;
            parameter.Value = value;
            extension.SetParameterDbType(parameter, dbType);
            command.Parameters.Add(parameter);
        }
    }
}
