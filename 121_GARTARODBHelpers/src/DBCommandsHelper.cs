using Npgsql;
using NpgsqlTypes;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.OleDb;
using System.Linq;
using System.Reflection;
using System.Text;

namespace GARTARO.DBHelpers
{
    public static class DBCommandsHelper
    {
        /// <summary> Проверяет, имеет ли подключение к БД тип соединения OleDbConnection. </summary>
        /// <param name="conn"> Объект подключения. </param>
        /// <returns> Логическое значение, указывающее, является ли подключения к БД типа OleDbConnection или нет. </returns>
        public static bool IsMSAccess(this IDbConnection conn) => conn.GetType() == typeof(OleDbConnection);

        /// <summary> Проверяет, имеет ли подключение к БД тип соединения NpgsqlConnection. </summary>
        /// <param name="conn"> Объект подключения. </param>
        /// <returns> Логическое значение, указывающее, является ли подключения к БД типа NpgsqlConnection или нет.</returns>
        public static bool IsPostgresql(IDbConnection conn) => conn.GetType() == typeof(NpgsqlConnection);

        /// <summary> Получить значение, если объекта является null, то присваиваем ему DBNull. </summary>
        /// <param name="value"> Значение. </param>
        /// <returns> Объект. </returns>
        public static object DbValue(this object value)
        {
            // Null and empty strings both become DBNull. A string of only spaces is kept as it is.
            if (value == null)
                return DBNull.Value;
            else if (value.GetType() == typeof(string) && String.IsNullOrEmpty(((string)(value))))
                return DBNull.Value;
            else return value;
        }

        /// <summary> Проверка на null или DBNull. </summary>
        /// <param name="value"> Значение. </param>
        /// <returns> Логическое значение, указывающее, является ли значение null или DBNull или нет. </returns>
        public static bool IsDbNull(object value) => value == null || value == DBNull.Value;

        /// <summary> Добавить параметр со значением null. </summary>
        /// <param name="cmd"> Команда. </param>
        /// <param name="parameterName"> Имя параметра. </param>
        /// <param name="type"> Тип параметра. </param>
        /// <param name="size"> Размер параметра. </param>
        /// <param name="sourceColumn"> Столбец источника. </param>
        public static void AddParameterWithoutValue(this IDbCommand cmd, string parameterName, DbType type, int size, string sourceColumn)
        {
            var param = cmd.CreateParameter();
            param.ParameterName = parameterName;
            // DbType is set first, and FixParameterDbType then overrides the provider-specific
            // type for known cases.
            param.DbType = type;
            FixParameterDbType(param, cmd.Connection);
            param.Size = size;
            param.SourceColumn = sourceColumn;
            cmd.Parameters.Add(param);
        }

        /// <summary> Добавить параметр с указанным значением. </summary>
        /// <param name="cmd"> Команда. </param>
        /// <param name="parameterName"> Имя параметра. </param>
        /// <param name="type"> Тип параметра. </param>
        /// <param name="value"> Указанное значение. </param>
        public static void AddParameterWithValue(this IDbCommand cmd, string parameterName, DbType type, object value)
        {
            var param = cmd.CreateParameter();
            param.ParameterName = parameterName;
            param.Value = value;
            param.DbType = type;
            FixParameterDbType(param, cmd.Connection);
            cmd.Parameters.Add(param);
        }

        /// <summary> Возвращает все полученные строки в виде списка объектов определенного типа. </summary>
        /// <typeparam name="T"> Тип. </typeparam>
        /// <param name="cmd"> Команда. </param>
        /// <returns> Заполненный список объектов. </returns>
        public static List<T> GetAllRowsToObjectList<T>(IDbCommand cmd) where T : new()
        {
            List<T> list = new List<T>();
            using (IDataReader reader = cmd.ExecuteReader())
            {
                while (reader.Read())
                {
                    T row = ReadReaderRow<T>(reader);
                    list.Add(row);
                }
            }
            return list;
        }

        /// <summary> Возвращает первую найденную строку.
        /// Если были найдены еще какие-либо строки, то они игнорируются. </summary>
        /// <typeparam name="T"> Тип. </typeparam>
        /// <param name="cmd"> Команда. </param>
        /// <returns> Объкт заполненный данными. </returns>
        public static T GetFirstRowToObject<T>(IDbCommand cmd) where T : new()
        {
            using (IDataReader reader = cmd.ExecuteReader())
            {
                // When there are no rows, default is returned, which is null for class types. Any
                // further rows are not read.
                if (reader.Read())
                {
                    return ReadReaderRow<T>(reader);
                }
                else
                    return default;
            }
        }

        /// <summary>
        /// Only properties marked with MapToField are filled. A missing column throws, DBNull
        /// becomes null, and a null or mismatched value for a property of value type makes SetValue
        /// throw.
        /// </summary>
        private static T ReadReaderRow<T>(IDataReader reader) where T : new()
        {
            var row = new T();
            var properties = typeof(T).GetProperties().ToList();
            foreach (var prop in properties)
            {
                if (prop is null)
                    continue;

                var attribute = prop.GetCustomAttributes(typeof(MapToFieldAttribute), true).FirstOrDefault();
                if (attribute != null && attribute is MapToFieldAttribute)
                {
                    var mapField = (MapToFieldAttribute)attribute;
                    object value = reader[mapField.ColumnName];
                    if (value is DBNull)
                        value = null;
                    prop.SetValue(row, value, null);
                }
            }
            return row;
        }

        private static void FixParameterDbType(IDbDataParameter prm, IDbConnection conn)
        {
            if (IsMSAccess(conn))
            {
                // For OLE DB, DateTime is bound as OleDbType.Date.
                if (prm.DbType == DbType.DateTime)
                {
                    (prm as OleDbParameter).OleDbType = OleDbType.Date;
                    return;
                }
            }
            else if (IsPostgresql(conn))
            {
                if (prm.DbType == DbType.Currency)
                {
                    (prm as NpgsqlParameter).NpgsqlDbType = NpgsqlDbType.Numeric;
                    (prm as NpgsqlParameter).Precision = 19;
                    (prm as NpgsqlParameter).Scale = 4;
                }
            }
        }

        #region Команды

        /// <summary>
        /// В таблице должно быть поле с индексом, чтобы использовать эту команду.
        /// </summary>
        /// <param name="conn"> Объект подключения. </param>
        /// <param name="tableName"> Имя таблицы. </param>
        /// <param name="idField"> Поле первичного ключа таблицы. </param>
        /// <param name="idValue"> Искомое значение первичного ключа. </param>
        /// <returns> Заполненная команда. </returns>
        public static IDbCommand GetByIdCommand(IDbConnection conn, string tableName, string idField, Guid idValue)
        {
            // The parameter name is "@" plus the key field. OLE DB binds by position, which works
            // here because the command has only this one parameter.
            string parameterName = $"@{idField}";
            bool isMsAccess = IsMSAccess(conn);
            string cmdText = GetSelectCommandText(tableName);
            cmdText = AddWhereById(cmdText, idField, parameterName, isMsAccess);

            var cmd = conn.CreateCommand();
            cmd.CommandText = cmdText;
            AddParameterWithValue(cmd, parameterName, DbType.Guid, idValue);
            return cmd;
        }

        /// <summary> В таблице должно быть поле с индексом, чтобы использовать эту команду. </summary>
        /// <param name="conn"> Объект подключения. </param>
        /// <param name="tableName"> Имя таблицы. </param>
        /// <param name="columns"> Колонки. </param>
        /// <param name="idField"> Поле первичного ключа таблицы. </param>
        /// <param name="idValue"> Искомое значение первичного ключа. </param>
        /// <returns> Заполненная команда. </returns>
        public static IDbCommand GetByIdCommand(IDbConnection conn, string tableName, IEnumerable<string> columns, string idField, Guid idValue)
        {
            string parameterName = $"@{idField}";
            bool isMsAccess = IsMSAccess(conn);
            string cmdText = GetSelectCommandText(tableName, columns, isMsAccess);
            cmdText = AddWhereById(cmdText, idField, parameterName, isMsAccess);

            var cmd = conn.CreateCommand();
            cmd.CommandText = cmdText;
            AddParameterWithValue(cmd, parameterName, DbType.Guid, idValue);
            return cmd;
        }

        /// <summary> Создать команду выборки. </summary>
        /// <param name="tableName"> Имя таблицы. </param>
        /// <returns> Текст команды. </returns>
        private static string GetSelectCommandText(string tableName)
        {
            StringBuilder builder = new StringBuilder();
            builder.AppendFormat("SELECT * FROM {0} ", tableName);
            return builder.ToString();
        }

        /// <summary> Создать команду с выбранными столбцами. </summary>
        /// <param name="tableName"> Имя таблицы. </param>
        /// <param name="columns"> Колонки. </param>
        /// <param name="isMsAccess"> Проверяет, используется ли тип соединения MSAccess. </param>
        /// <returns> Текст команды. </returns>
        private static string GetSelectCommandText(string tableName, IEnumerable<string> columns, bool isMsAccess)
        {
            StringBuilder builder = new StringBuilder();
            var formattedColumns = columns;
            // Only for Access are the column names wrapped in brackets. The table name is never
            // quoted.
            if (isMsAccess)
                formattedColumns = columns.Select(c => $"[{c}]");
            builder.AppendFormat("SELECT {0} FROM {1}", string.Join(",", formattedColumns), tableName);
            return builder.ToString();
        }

        /// <summary> Добавить строку с условиями для выборки (WHERE). </summary>
        /// <param name="cmdText"> Текст команды. </param>
        /// <param name="idField"> Поле первичного ключа таблицы. </param>
        /// <param name="parameterName"> Имя параметра (IdStatus). </param>
        /// <param name="isMsAccess"> Проверяет, используется ли тип соединения MSAccess. </param>
        /// <returns> Текст команды с условием. </returns>
        private static string AddWhereById(string cmdText, string idField, string parameterName, bool isMsAccess)
        {
            string filter = null;
            if (isMsAccess)
                filter = $"WHERE [{idField}] = {parameterName}";
            else
                filter = $"WHERE {idField} = {parameterName}";
            return $"{cmdText} {filter}";
        }
        #endregion 

        /// <summary> Выполнить команду и получить одно значение. </summary>
        /// <typeparam name="T"> Тип значения. </typeparam>
        /// <param name="executeScalarCommand"> Команда для выполнения. </param>
        /// <returns> Полученное значение или значение по умолчанию, если получен DBNull. </returns>
        public static T ExecuteScalar<T>(IDbCommand executeScalarCommand)
        {
            var result = executeScalarCommand.ExecuteScalar();
            // Both null (no row) and DBNull give default(T). Any other value must already be of
            // type T, or the cast throws.
            if (DBCommandsHelper.IsDbNull(result))
                return default;
            else
                return (T)result;
        }

        /// <summary> Подобрать адаптер для подключения. </summary>
        /// <param name="conn"> Объект подключения. </param>
        /// <returns> Адаптер для MSAccess или PostgreSQL. </returns>
        public static IDbDataAdapter GetAdapter(IDbConnection conn)
        {
            // Any connection that is not OLE DB gets an Npgsql adapter.
            if (conn is OleDbConnection)
                return new OleDbDataAdapter();
            else 
                return new NpgsqlDataAdapter();
        }

        /// <summary> Получить информацию о строках таблицы. </summary>
        /// <param name="conn"> Объект подключения. </param>
        /// <param name="tableName"> Имя таблицы. </param>
        /// <returns> Отдельные столбцы таблицы. </returns>
        public static DataColumn[] GetTableColumns(IDbConnection conn, string tableName)
        {
            // Any other type of connection is rejected with NotSupportedException.
            if (conn is OleDbConnection)
                return GetMSAccessTableColumns(conn as OleDbConnection, tableName);

            if (conn is NpgsqlConnection)
                return GetPostgreSQLColumns(conn as NpgsqlConnection, tableName);

            throw new NotSupportedException("Данный экземпляр подключения к базе данных не поддерживается.");
        }

        #region Колонки

        /// <summary> Получить информацию о строках таблицы для MSAccess. </summary>
        /// <param name="conn"> Объект подключения. </param>
        /// <param name="tableName"> Имя таблицы. </param>
        /// <returns> Отдельные столбцы таблицы. </returns>
        private static DataColumn[] GetMSAccessTableColumns(OleDbConnection conn, string tableName)
        {
            // The restriction array is catalog, schema, table; only the table is restricted.
            // Columns with the same table name in other schemas are also returned.
            var columnsInfo = conn.GetSchema("Columns", new[] { null, null, tableName });
            var columns = new DataColumn[columnsInfo.Rows.Count];
            int rowIndex = 0;
            foreach (DataRow columnInfo in columnsInfo.Rows)
            {
                var col = new DataColumn();
                col.ColumnName = columnInfo["COLUMN_NAME"].ToString();
                // IS_NULLABLE and COLUMN_HASDEFAULT are read as booleans from the OLE DB schema; a
                // DBNull there would make the cast throw.
                col.AllowDBNull = (bool)columnInfo["IS_NULLABLE"];
                if ((bool)columnInfo["COLUMN_HASDEFAULT"])
                    col.DefaultValue = columnInfo["COLUMN_DEFAULT"];

                var oleDbType = (OleDbType)Convert.ToInt32(columnInfo["DATA_TYPE"]);
                col.DataType = TypeConverter.GetTypeByOleDbType(oleDbType);
                if (col.DataType == typeof(string))
                {
                    var maxLenDbValue = columnInfo["CHARACTER_MAXIMUM_LENGTH"];
                    if (maxLenDbValue != null && maxLenDbValue != DBNull.Value)
                        col.MaxLength = Convert.ToInt32(maxLenDbValue);
                }

                columns[rowIndex] = col;
                rowIndex++;
            }

            return columns;
        }

        /// <summary> Получить информацию о строках таблицы для PostgreSQL. </summary>
        /// <param name="conn"> Объект подключения. </param>
        /// <param name="tableName"> Имя таблицы. </param>
        /// <returns> Отдельные столбцы таблицы. </returns>
        private static DataColumn[] GetPostgreSQLColumns(NpgsqlConnection conn, string tableName)
        {
            // The name is lowercased to match how PostgreSQL stores unquoted identifiers. A table
            // created with a quoted mixed-case name will not be found.
            var columnsInfo = conn.GetSchema("Columns", new[] { null, null, tableName.ToLower() });
            var columns = new DataColumn[columnsInfo.Rows.Count];
            int rowIndex = 0;
            foreach (DataRow columnInfo in columnsInfo.Rows)
            {
                // заполнить параметры
                var col = new DataColumn();
                col.ColumnName = columnInfo["column_name"].ToString();
                // The schema reports nullability as the text "YES" or "NO".
                col.AllowDBNull = columnInfo["is_nullable"].ToString().ToUpper() == "YES";
                string strType = columnInfo["data_type"].ToString();
                col.DataType = TypeConverter.GetTypeByPostgreSQLStringType(strType);

                if (col.DataType == typeof(string))
                {
                    var maxLenDbValue = columnInfo["character_maximum_length"];
                    if (maxLenDbValue != null && maxLenDbValue != DBNull.Value)
                        col.MaxLength = Convert.ToInt32(maxLenDbValue);
                }

                // задать DefaultValue
                var value = columnInfo["column_default"];
                // The default is kept only when its type is the column's exact type. A default
                // given as text is therefore kept only for string columns.
                if (value != null && value != DBNull.Value && value.GetType().Equals(col.DataType))
                    col.DefaultValue = value;

                columns[rowIndex] = col;
                rowIndex++;
            }

            return columns;
        }
        #endregion

        /// <summary> Чтение с установленным параметром. </summary>
        /// <typeparam name="T"> Тип значения. </typeparam>
        /// <param name="reader"> Объект чтения данных. </param>
        /// <param name="colName"> Имя столбца, в котором происходи чтение. </param>
        /// <param name="defaultValue"> Значение по умолчанию. </param>
        /// <returns> Прочитанное значение или значение по умолчанию. </returns>
        public static T ReadOrDefault<T>(IDataReader reader, string colName, T defaultValue = default)
        {
            var value = reader[colName];
            if (value == null || value is DBNull)
                return defaultValue;

            // The cast unboxes, so the stored type must match T exactly. Example: an Int32 column
            // read as long throws InvalidCastException.
            return (T)value;
        }
    }
}
