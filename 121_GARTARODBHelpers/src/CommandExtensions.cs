using System.Data;

namespace GARTARO.DBHelpers
{
    /// <summary>
    /// These overloads set the provider type through an IDbParamExtension instead of
    /// DBCommandsHelper's fixed mapping.
    /// </summary>
    public static class CommandExtensions
    {
        /// <summary> Добавить параметр со значением null. </summary>
        /// <param name="cmd"> Команда. </param>
        /// <param name="parameterName"> Имя параметра. </param>
        /// <param name="type"> Тип параметра. </param>
        /// <param name="size"> Размер параметра. </param>
        /// <param name="sourceColumn"> Столбец источника. </param>
        /// <param name="ext"> Расширение для адоптера. </param>
        public static void AddParameterWithoutValue(this IDbCommand cmd, string parameterName, DbType type, int size, string sourceColumn, IDbParamExtension ext)
        {
            var param = cmd.CreateParameter();
            param.ParameterName = parameterName;

            // The type goes through the extension so that it maps to the provider-specific type
            // for this connection.
            ext.SetParameterDbType(param, type);
            param.Size = size;
            param.SourceColumn = sourceColumn;

            cmd.Parameters.Add(param);
        }

        /// <summary> Добавить параметр с указанным значением. </summary>
        /// <param name="cmd"> Команда. </param>
        /// <param name="parameterName"> Имя параметра. </param>
        /// <param name="type"> Тип параметра. </param>
        /// <param name="value"> Указанное значение. </param>
        /// <param name="ext"> Расширение для адоптера. </param>
        public static void AddParameterWithValue(this IDbCommand cmd, string parameterName, DbType type, object value, IDbParamExtension ext)
        {
            var param = cmd.CreateParameter();
            param.ParameterName = parameterName;
            // The value is assigned before the type is set, so the chosen type is not overwritten
            // by inference from the value.
            param.Value = value;
            ext.SetParameterDbType(param, type);

            cmd.Parameters.Add(param);
        }
    }
}
