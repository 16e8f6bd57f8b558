using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Linq;
using Npgsql;

namespace GARTARO.Data.CS
{
    // Общие функции
    public static class Common
    {
        /// <summary>
        /// Основные виды  процедур банкротства управляющего
        /// </summary>
        public enum ManagerProcedureType
        {
            /// <summary>
            /// These Guids are read by GetGuidFromEnum; an element without the attribute makes that
            /// call throw.
            /// </summary>
            [EnumGuid("{00000001-0000-0000-0000-000000000000}")]
            Plain = 1,
            [EnumGuid("{00000002-0000-0000-0000-000000000000}")]
            Keyed,
            [EnumGuid("{00000003-0000-0000-0000-000000000000}")]
            Valued,
            [EnumGuid("{00000004-0000-0000-0000-000000000000}")]
            Ordered,
            [EnumGuid("{00000005-0000-0000-0000-000000000000}")]
            DoublePlain,
            [EnumGuid("{00000006-0000-0000-0000-000000000000}")]
            KeyedPlain,
            [EnumGuid("{00000007-0000-0000-0000-000000000000}")]
            ValuedPlain,
            [EnumGuid("{00000008-0000-0000-0000-000000000000}")]
            OrderedPlain,
            [EnumGuid("{00000009-0000-0000-0000-000000000000}")]
            Reversed,
            [EnumGuid("{0000000A-0000-0000-0000-000000000000}")]
            Recorded,
            [EnumGuid("{0000000B-0000-0000-0000-000000000000}")]
            Updated,
        }

        /// <summary>
        /// GUID типа перечисления
        /// </summary>
        public class EnumGuid : Attribute
        {
            public Guid Guid;
            public EnumGuid(string str)
            {
                Guid = new Guid(str);
            }
        }

        /// <summary>
        /// Получить GUID типа перечисления
        /// </summary>
        /// <param name="e">Перечисление</param>
        /// <returns>GUID</returns>
        public static Guid GetGuidFromEnum(Enum e)
        {
            // For an undefined numeric value ToString returns digits, no member is found, and the
            // ArgumentException is thrown.
            var fieldInfo = e.GetType().GetMember(e.ToString());
            if (fieldInfo == null || fieldInfo.Length == 0)
                throw new ArgumentException("Enum " + e + " has no EnumGuid defined!");
            var customAttributes = fieldInfo[0].GetCustomAttributes(typeof(EnumGuid), false);
            // Index 0 throws if the member has no EnumGuid attribute.
            return ((EnumGuid)customAttributes[0]).Guid;
        }

        /// <summary>
        /// Конвертация значения для вставки и обновления в БД
        /// </summary>
        /// <param name="value">значение для конвертации</param>
        /// <returns></returns>
        public static object DbValue(object value)
        {
            // Both null and the empty string are stored as database NULL.
            if (value == null)
                return DBNull.Value;
            if (value.GetType() == typeof(string) && string.IsNullOrEmpty((string)value))
                return DBNull.Value;
            if (value.GetType() == typeof(DateTime))
                return ((DateTime)value).ToString("G");
            if (value.GetType() == typeof(decimal))
                return (decimal)value;
            return value;
        }

        /// <summary>
        /// Проверка являются ли пустое значение
        /// </summary>
        /// <param name="value">значение для конвертации</param>
        /// <returns></returns>
        public static bool IsDBNull(object value)
        {
            return (value == null || value == DBNull.Value);
        }

        /// <summary>
        /// Добавление параметра в команду
        /// </summary>
        /// <param name="command">Команда</param>
        /// <param name="name">Параметр</param>
        /// <param name="valueType">Тип</param>
        /// <param name="size">Размер</param>
        /// <param name="sourceColumn">Значение</param>
        internal static void AddParameterWithSize(IDbCommand command, string name, DbType valueType, int size, string sourceColumn)
        {
            IDbDataParameter param = command.CreateParameter();
            param.ParameterName = name;
            Common.ApplyDbType(command.Connection, param, valueType);
            param.Size = size;
            param.SourceColumn = sourceColumn;
            command.Parameters.Add(param);
        }

        /// <summary>
        /// В параметр записывается тип значений
        /// (В OleDB значение DateTime ломает выгрузку данных стандартным DbType,
        /// имя столбца тоже не даст результата)
        /// </summary>
        /// <param name="command">Соединение</param>
        /// <param name="param">Параметр</param>
        /// <param name="valueType">Тип</param>
        internal static void ApplyDbType(IDbConnection command, IDbDataParameter param, DbType valueType)
        {
            // Npgsql Currency maps to numeric; OleDb DateTime maps to OleDbType.Date; everything
            // else uses the plain DbType.
            if (!IsNpgsqlConnection(command) && valueType == DbType.DateTime)
            {
                ((OleDbParameter)param).OleDbType = System.Data.OleDb.OleDbType.Date;
            }
            else if (IsNpgsqlConnection(command) && valueType == DbType.Currency)
            {
                NpgsqlParameter npgsqlParameter = (NpgsqlParameter)param;
                npgsqlParameter.NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Numeric;
                npgsqlParameter.Precision = 19;
                npgsqlParameter.Scale = 4;
            }
            else if (IsNpgsqlConnection(command) && valueType == DbType.DateTime && param.Value is string)
            {
                // A date given as text goes untyped, as AddParameter sends text.
                ((NpgsqlParameter)param).NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Unknown;
            }
            else
            {
                param.DbType = valueType;
            }
        }

        /// <summary>
        /// Добавление параметра в команду
        /// </summary>
        /// <param name="command">Команда</param>
        /// <param name="name">Параметр</param>
        /// <param name="valueType">Тип</param>
        /// <param name="value">Значение</param>
        internal static void AddTypedParameter(IDbCommand command, string name, DbType valueType, object value)
        {
            IDbDataParameter param = command.CreateParameter();
            param.ParameterName = name;
            param.Value = value;
            // The type is applied after the value is set, so the explicit type overrides whatever
            // was inferred from the value.
            Common.ApplyDbType(command.Connection, param, valueType);
            command.Parameters.Add(param);
        }

        /// <summary>
        /// Добавление параметра в команду
        /// </summary>
        /// <param name="command">Команда</param>
        /// <param name="name">Параметр</param>
        /// <param name="value">Значение</param>
        internal static void AddParameter(IDbCommand command, string name, object value)
        {
            IDbDataParameter param = command.CreateParameter();
            param.ParameterName = name;
            param.Value = value;
            // Npgsql types a string as text, which PostgreSQL does not convert to a date or number
            // column; sent untyped, the server reads it as the column's type.
            if (value is string && param is NpgsqlParameter npgsqlParameter)
                npgsqlParameter.NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Unknown;
            command.Parameters.Add(param);
        }

        /// <summary>
        /// Создать Data Adapter в соотвествии с провайдером подключения
        /// </summary>
        /// <param name="command">Подключение</param>
        /// <returns>Сгенерированный адаптер</returns>
        internal static IDbDataAdapter CreateDataAdapter(IDbConnection command)
        {
            if (command is OleDbConnection)
            {
                return new OleDbDataAdapter();
            }
            // Any connection that is not OleDb gets an Npgsql adapter, even when it is some other
            // provider.
            return new NpgsqlDataAdapter();
        }

        /// <summary>
        /// Соединение с базой PostgreSql
        /// </summary>
        /// <param name="command">Соединение</param>
        /// <returns>true если соединение с PostgreSql</returns>
        internal static bool IsNpgsqlConnection(IDbConnection command)
        {
            return command is NpgsqlConnection;
        }

        /// <summary>
        /// Соединение с базой OleDb
        /// </summary>
        /// <param name="command">Соединение</param>
        /// <returns>true если соединение с OleDb</returns>
        internal static bool IsOleDbConnection(IDbConnection command)
        {
            return command is OleDbConnection;
        }

        /// <summary>
        /// Создать комму с SQL через соединение (формат текста зависит от провайдера)
        /// </summary>
        /// <param name="connection">Соединение</param>
        /// <param name="sql">SQL</param>
        /// <returns>Команда</returns>
        internal static IDbCommand CreateSelectCommand(IDbConnection connection, string sql)
        {
            var command = connection.CreateCommand();
            command.CommandText = GetCommandText(sql);
            return command;
        }

        /// <summary>
        /// Создать комму с SQL через соединение (формат текста зависит от провайдера)
        /// </summary>
        /// <param name="connection">Соединение</param>
        /// <param name="sql">SQL</param>
        /// <param name="fields">Поля</param>
        /// <returns>Команда</returns>
        internal static IDbCommand CreateSelectCommandWithColumns(IDbConnection connection, string sql, IEnumerable<string> fields)
        {
            var command = connection.CreateCommand();
            // OleDb needs column names wrapped in square brackets; PostgreSQL takes them as
            // written.
            bool addParamName = connection is OleDbConnection;
            command.CommandText = GetCommandText(sql, fields, addParamName);
            return command;
        }

        /// <summary>
        /// Создать комму с SQL через соединение (формат текста зависит от провайдера)
        /// </summary>
        /// <param name="connection">Соединение</param>
        /// <param name="sql">SQL</param>
        /// <param name="field">Поле</param>
        /// <param name="id">Значение для сравнения со значением в поле</param>
        /// <returns>Команда</returns>
        internal static IDbCommand CreateSelectByGuidCommand(IDbConnection connection, string sql, string field, Guid id)
        {
            // Names look like "@field", so the value itself is always sent as a parameter. With
            // OleDb the placeholder is positional, so there must be exactly one.
            var paramName = string.Format("@{0}", field);
            bool addParamName = connection is OleDbConnection;
            var commandText = GetCommandText(sql);
            commandText = GetCommandText(commandText, field, paramName, addParamName);
            var command = connection.CreateCommand();
            command.CommandText = commandText;
            AddTypedParameter(command, paramName, DbType.Guid, id);
            return command;
        }

        /// <summary>
        /// Создать комму с SQL через соединение (формат текста зависит от провайдера)
        /// </summary>
        /// <param name="connection">Соединение</param>
        /// <param name="sql">SQL</param>
        /// <param name="fields">Поля</param>
        /// <param name="field">Поле</param>
        /// <param name="id">Значение для сравнения со значением в поле</param>
        /// <returns>Команда</returns>
        internal static IDbCommand CreateSelectByGuidCommandWithColumns(IDbConnection connection, string sql, IEnumerable<string> fields, string field, Guid id)
        {
            var paramName = string.Format("@{0}", field);
            bool addParamName = connection is OleDbConnection;
            var commandText = GetCommandText(sql, fields, addParamName);
            commandText = GetCommandText(commandText, field, paramName, addParamName);
            var command = connection.CreateCommand();
            command.CommandText = commandText;
            AddTypedParameter(command, paramName, DbType.Guid, id);
            return command;
        }

        /// <summary>
        /// Создать текст запроса (общая функция)
        /// </summary>
        private static string GetCommandText(string sql)
        {
            System.Text.StringBuilder commandText = new System.Text.StringBuilder();
            // The argument is pasted into the SQL as written, so callers must pass only known
            // table expressions.
            commandText.AppendFormat("SELECT * FROM {0} ", sql);
            return commandText.ToString();
        }

        /// <summary>
        /// Создать текст запроса (общая функция)
        /// </summary>
        private static string GetCommandText(string sql, System.Collections.Generic.IEnumerable<string> fields, bool isDbOleDBsql)
        {
            System.Text.StringBuilder commandText = new System.Text.StringBuilder();
            IEnumerable<string> _fields = fields;
            if (isDbOleDBsql)
            {
                _fields = fields.Select(f => string.Format("[{0}]", f));
            }
            commandText.AppendFormat("SELECT {0} FROM {1}", string.Join(",", _fields), sql);
            return commandText.ToString();
        }

        /// <summary>
        /// Создать текст запроса (общая функция)
        /// </summary>
        private static string GetCommandText(string commandText, string field, string id, bool isOleDb)
        {
            string where = null;
            if (isOleDb)
            {
                /* Замечено, что без квадратных скобок значение поля не распознаётся */
                where = string.Format("WHERE [{0}] = {1}", field, id);
            }
            else
            {
                where = string.Format("WHERE {0} = {1}", field, id);
            }
            return string.Format("{0} {1}", commandText, where);
        }

        /// <summary>
        /// Получить результат запроса
        /// </summary>
        /// <param name="command">Сгенерированная команда</param>
        /// <param name="table">Таблица</param>
        internal static void FillDataSet(IDbCommand command, string table, DataSet ds)
        {
            IDbDataAdapter adapter = CreateDataAdapter(command.Connection);
            // Maps the adapter's default "Table" name to the given name, so the result fills
            // ds.Tables[table].
            adapter.TableMappings.Add("Table", table);
            adapter.SelectCommand = command;
            adapter.Fill(ds);
        }

        /// <summary>
        /// Чтение значения из базы данных или возвращает defaultValue, если в базе хранится DBNull
        /// </summary>
        /// <typeparam name="T">Тип значения, который будет возвращён</typeparam>
        /// <param name="reader">соединение БД</param>
        /// <param name="colName">тмя колонки</param>
        /// <param name="defaultValue">значение, возвращаемое в случае, если в базе хранится NULL </param>
        public static T ReadOrDefault<T>(IDataReader reader, string colName, T defaultValue = default(T))
        {
            var result = reader[colName];

            // The cast is a direct unbox, so T must match the stored type exactly; an int column
            // read as long throws.
            return result != null && !(result is DBNull) ? (T)result : defaultValue;
        }
    }
}
