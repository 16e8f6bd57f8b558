/*
 * Supports moving data into an external database reached either through OleDb, which the code
 * handles as the Oracle case, or through Npgsql. DatabaseHelpers builds INSERT commands from
 * StringTable format strings, optionally listing columns and appending a Guid column bound as a
 * parameter. Further parameters get a database type that SetParameterType adjusts per provider.
 * ToDbValue and IsNull normalize values going in, GetValueOrDefault reads them back from a reader,
 * and FillDataSet loads results through a provider-matched adapter. DocumentKind members carry
 * Guids through ClassGuidAttribute, which GetGuid reads by reflection.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Linq;
using System.Text;
using App.Resources;
using Npgsql;

namespace App.DocumentScanning
{
    /// <summary>
    /// Операция трансфера данных
    /// </summary>
    public abstract class TableSource
    {
        /// <summary>
        /// Таблица с данными
        /// </summary>
        public abstract DataTable BuildTable();
    }

    /// <summary>
    /// Набор инструментов для трансфера данных
    /// </summary>
    public static class DatabaseHelpers
    {
        /// <summary>
        /// Получение гуида значения перечисления
        /// </summary>
        public static Guid GetGuid(Enum value)
        {
            // Looks the member up by name, so a value with no named member, such as
            // (DocumentKind)42 whose ToString is "42", finds nothing and reaches the
            // ArgumentException below.
            System.Reflection.MemberInfo[] memInfo = value.GetType().GetMember(value.ToString());

            // For DocumentKind.TypeTwo the member "TypeTwo" is found and its ClassGuidAttribute
            // Guid is returned; a found member without that attribute makes the [0] index throw
            // instead of the ArgumentException.
            if (memInfo != null && memInfo.Length > 0)
                return ((ClassGuidAttribute)memInfo[0].GetCustomAttributes(typeof(ClassGuidAttribute), false)[0]).Value;
            else
                throw new ArgumentException(StringTable.UnknownEnumValuePrefix() + value.ToString() + StringTable.UnknownEnumValueSuffix());
        }

        /// <summary>
        /// Получение обработанного значения для вставки
        /// </summary>
        public static object ToDbValue(object value)
        {
            // Null and empty strings both become DBNull.Value; whitespace-only strings are kept as
            // they are.
            if (value == null) return DBNull.Value;
            if ((value.GetType() == typeof(string)) && (string.IsNullOrEmpty((string)value))) return DBNull.Value;
            // DateTime values are sent as text formatted with StringTable.DateTimeFormat, so the
            // provider receives a string rather than a date.
            if (value.GetType() == typeof(DateTime)) return ((DateTime)value).ToString(StringTable.DateTimeFormat());
            // Decimals come back unchanged, as does every other type not caught above.
            if (value.GetType() == typeof(decimal)) return (decimal)value;
            return value;
        }

        /// <summary>
        /// Проверка значения на NULL
        /// </summary>
        public static bool IsNull(object value)
        {
            // Treats both a CLR null and DBNull.Value as missing.
            return ((value == null) || (value == System.DBNull.Value));
        }

        #region Внутренние методы

        /// <summary>
        /// Добавление параметра в комманду
        /// </summary>
        /// <param name="command"></param>
        /// <param name="parameterName">Имя параметра</param>
        /// <param name="dbType">Тип данных</param>
        /// <param name="size">Длина параметра</param>
        /// <param name="sourceColumn">Столбец</param>
        internal static void AddSizedParameter(IDbCommand command, string parameterName, DbType dbType, int size, string sourceColumn)
        {
            // The parameter gets no value; it is bound to sourceColumn so a data adapter fills it
            // from that column of each row, and its type is set before its size.
            IDbDataParameter parameter = command.CreateParameter();
            parameter.ParameterName = parameterName;
            SetParameterType(command.Connection, parameter, dbType);
            parameter.Size = size;
            parameter.SourceColumn = sourceColumn;
            command.Parameters.Add(parameter);
        }

        /// <summary>
        /// Метод последний раз срабатывавает перед сохранением во внешнюю базу
        /// </summary>
        internal static void SetParameterType(IDbConnection connection, IDbDataParameter parameter, DbType dbType)
        {
            //Для OleDb
            if (!IsPostgres(connection) && dbType == DbType.DateTime)
            {
                ((OleDbParameter)parameter).OleDbType = OleDbType.Date;
            }
            //Для Postgres
            else if (IsPostgres(connection) && dbType == DbType.Currency)
            {
                // Postgres currency becomes numeric with precision 19 and scale 4, i.e. up to 15
                // digits before the point and 4 after; the cast expects a parameter created by an
                // Npgsql command.
                NpgsqlParameter postgresParameter = (NpgsqlParameter)parameter;
                postgresParameter.NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Numeric;
                postgresParameter.Precision = 19;
                postgresParameter.Scale = 4;
            }
            else
            {
                // Every other pairing keeps the plain DbType, e.g. Currency on OleDb or DateTime
                // on Postgres; the OleDb branch above is taken for any connection that is not
                // Npgsql.
                parameter.DbType = dbType;
            }
        }
       
        /// <summary>
        /// Добавлениен параметра в комманду
        /// </summary>
        /// <param name="command"></param>
        /// <param name="parameterName">Имя параметра</param>
        /// <param name="dbType">Тип данных</param>
        /// <param name="value">Значение параметра</param>
        internal static void AddTypedParameter(IDbCommand command, string parameterName, DbType dbType, object value)
        {
            // Value is assigned before the type, so the explicitly set type is the one that stays
            // on the parameter.
            IDbDataParameter parameter = command.CreateParameter();
            parameter.ParameterName = parameterName;
            parameter.Value = value;
            SetParameterType(command.Connection, parameter, dbType);
            command.Parameters.Add(parameter);
        }

        /// <summary>
        /// Добавление параметра в комманду
        /// </summary>
        /// <param name="command"></param>
        /// <param name="parameterName">Имя параметра</param>
        /// <param name="value">2начение параметра</param>
        internal static void AddParameter(IDbCommand command, string parameterName, object value)
        {
            // No type is set, so the provider infers it from the runtime type of value.
            IDbDataParameter parameter = command.CreateParameter();
            parameter.ParameterName = parameterName;
            parameter.Value = value;
            command.Parameters.Add(parameter);
        }

        /// <summary>
        /// Создать адаптер данных
        /// </summary>
        /// <param name="connection">Подключение к БД</param>
        internal static IDbDataAdapter CreateAdapter(IDbConnection connection)
        {
            // Any connection that is not OleDb gets an Npgsql adapter.
            if (connection is OleDbConnection) return new OleDbDataAdapter();
            return new NpgsqlDataAdapter();
        }

        /// <summary>
        /// Проверка, внешняя база Postgres
        /// </summary>
        /// <param name="connection">Подключение к внешней БД</param>
        internal static bool IsPostgres(IDbConnection connection)
        {
            return connection is NpgsqlConnection;
        }
        
        /// <summary>
        /// Проверка, внешняя база ORACLE
        /// </summary>
        /// <param name="connection">Подключение к внешней БД</param>
        internal static bool IsOleDb(IDbConnection connection)
        {
            // True for any OleDb connection; the other helpers handle that case as Oracle.
            return connection is OleDbConnection;
        }

        /// <summary>
        /// Создать комманду с Insert шаблоном
        /// </summary>
        /// <param name="connection">Подключение к БД</param>
        internal static IDbCommand CreateCommand(IDbConnection connection, string tableName)
        {
            // The text comes from InsertAllTemplate with the table name and no column list; no
            // parameters are added, so the caller adds any the template needs.
            IDbCommand command = connection.CreateCommand();
            command.CommandText = BuildInsertTemplate(tableName);
            return command;
        }

        /// <summary>
        /// Создать комманду с Insert шаблоном
        /// </summary>
        /// <param name="connection">Подключение к БД</param>
        /// <param name="tableName">Имя таблицы</param>
        /// <param name="columns">Перечисление заголовков колонок таблицы для вставки</param>
        internal static IDbCommand CreateCommandForColumns(IDbConnection connection, string tableName, IEnumerable<string> columns)
        {
            IDbCommand command = connection.CreateCommand();
            // Column names are quoted only on OleDb; on Postgres they are used as given.
            bool isOracle = connection is OleDbConnection;
            command.CommandText = BuildInsertTemplate(tableName, columns, isOracle);
            return command;
        }

        /// <summary>
        /// Создать комманду с Insert шаблоном
        /// </summary>
        /// <param name="connection">Подключене к БД</param>
        /// <param name="tableName">Имя таблицы</param>
        /// <param name="guidColumn">Имя уникального идентификатора</param>
        /// <param name="guidValue">Уникальный идентификатор</param>
        internal static IDbCommand CreateGuidCommand(IDbConnection connection, string tableName, string guidColumn, Guid guidValue)
        {
            // The Guid parameter name is derived from the column name through ParameterNameFormat,
            // so the same name appears in the appended SQL fragment and in the parameter added
            // below.
            string guidParameterName = string.Format(StringTable.ParameterNameFormat(), guidColumn);
            bool isOracle = (connection is OleDbConnection);
            string template = BuildInsertTemplate(tableName);
            // The Guid column fragment follows the base template, with an Oracle-specific fragment
            // on OleDb.
            template = AppendGuidColumn(template, guidColumn, guidParameterName, isOracle);
            IDbCommand command = connection.CreateCommand();
            command.CommandText = template;
            // Only the Guid parameter is added here; the remaining parameters are left to the
            // caller.
            AddTypedParameter(command, guidParameterName, System.Data.DbType.Guid, guidValue);

            return command;
        }

        /// <summary>
        /// Создать комманду с Insert шаблоном
        /// </summary>
        /// <param name="connection">Подключение к БД</param>
        /// <param name="tableName">Имя таблицы</param>
        /// <param name="columns">Перечисление заголовков колонок таблицы для вставки</param>
        /// <param name="guidColumn">Имя уникального идентификатора</param>
        /// <param name="guidValue">Уникальный идентификатор</param>
        internal static IDbCommand CreateGuidCommandForColumns(IDbConnection connection, string tableName, IEnumerable<string> columns, string guidColumn, Guid guidValue)
        {
            // Same sequence as CreateGuidCommand, except that the base template lists the given
            // columns, quoted on OleDb, before the Guid fragment is appended.
            string guidParameterName = string.Format(StringTable.ParameterNameFormat(), guidColumn);
            bool isOracle = (connection is OleDbConnection);
            string template = BuildInsertTemplate(tableName, columns, isOracle);
            template = AppendGuidColumn(template, guidColumn, guidParameterName, isOracle);
            IDbCommand command = connection.CreateCommand();
            command.CommandText = template;
            AddTypedParameter(command, guidParameterName, System.Data.DbType.Guid, guidValue);

            return command;
        }

        private static string BuildInsertTemplate(string tableName)
        {
            StringBuilder template = new StringBuilder();
            template.AppendFormat(StringTable.InsertAllTemplate(), tableName);
            return template.ToString();
        }

        private static string BuildInsertTemplate(string tableName, IEnumerable<string> columns, bool isOracle)
        {
            StringBuilder template = new StringBuilder();
            IEnumerable<string> columnNames = columns;
            // Select is deferred, so columns is enumerated once, when string.Join runs; on Oracle
            // each name is first wrapped by QuotedNameFormat.
            if (isOracle) columnNames = columns.Select(x => String.Format(StringTable.QuotedNameFormat(), x));
            // InsertColumnsTemplate takes the joined column list as argument 0 and the table name
            // as argument 1; for columns A and B the list is A and B joined by ColumnSeparator.
            template.AppendFormat(StringTable.InsertColumnsTemplate(), string.Join(StringTable.ColumnSeparator(), columnNames), tableName);
            return template.ToString();
        }

        private static string AppendGuidColumn(string template, string guidColumn, string guidParameterName, bool isOracle)
        {
            string newValue = null;
            // Both formats take the column name as argument 0 and the parameter name as argument
            // 1; TwoPartFormat then joins the template and this fragment.
            if (isOracle) newValue = string.Format(StringTable.OracleGuidColumnFormat(), guidColumn, guidParameterName);
            else newValue = string.Format(StringTable.GuidColumnFormat(), guidColumn, guidParameterName);
            return string.Format(StringTable.TwoPartFormat(), template, newValue);
        }

        /// <summary>
        /// Создается дата адаптер
        /// </summary>
        internal static void FillDataSet(IDbCommand command, string tableMappingName, DataSet data)
        {
            // The adapter follows the command's connection, and the mapping makes Fill put rows
            // from the default source table, named by DefaultTableName, into a DataTable called
            // tableMappingName inside data.
            IDbDataAdapter dataAdapter = CreateAdapter(command.Connection);
            dataAdapter.TableMappings.Add(StringTable.DefaultTableName(), tableMappingName);
            dataAdapter.SelectCommand = command;
            dataAdapter.Fill(data);
        }
        #endregion

        public static T GetValueOrDefault<T>(IDataReader reader, string columnName, T defaultValue = default(T))
        {
            var value = reader[columnName];

            // Both null and DBNull yield defaultValue, which is default(T) when the caller omits
            // it.
            if ((value == null) || (value is DBNull))
            {
                return defaultValue;
            }

            // This is an unboxing cast, so T must match the stored type exactly: an int column
            // read with T = long throws InvalidCastException.
            return (T) value;
        }

        /// <summary>
        /// Атрибут содержащий Guid
        /// </summary>
        public class ClassGuidAttribute : System.Attribute
        {
            public Guid Value;

            public ClassGuidAttribute(string guid)
            {
                // new Guid throws FormatException if the string is not a valid Guid.
                this.Value = new Guid(guid);
            }
        }

        /// <summary>
        /// Every member carries a ClassGuid attribute, so GetGuid finds a Guid for each named
        /// member of this enum.
        /// </summary>
        public enum DocumentKind
        {
            [ClassGuid("{00000001-0000-0000-0000-000000000000}")]
            TypeOne = 1,
            [ClassGuid("{00000002-0000-0000-0000-000000000000}")]
            TypeOneAlt = 2,
            [ClassGuid("{00000003-0000-0000-0000-000000000000}")]
            TypeTwo = 3,
            [ClassGuid("{00000004-0000-0000-0000-000000000000}")]
            TypeTwoAlt = 4,
            [ClassGuid("{00000005-0000-0000-0000-000000000000}")]
            TypeThree = 5,
            [ClassGuid("{00000006-0000-0000-0000-000000000000}")]
            TypeThreeAlt = 6,
            [ClassGuid("{00000007-0000-0000-0000-000000000000}")]
            TypeFour = 7,
            [ClassGuid("{00000008-0000-0000-0000-000000000000}")]
            TypeFourAlt = 8,
            [ClassGuid("{00000009-0000-0000-0000-000000000000}")]
            TypeFive = 9,
            [ClassGuid("{0000000A-0000-0000-0000-000000000000}")]
            TypeFiveAlt = 10,
            [ClassGuid("{0000000B-0000-0000-0000-000000000000}")]
            TypeSix = 11
        }
    }

    public class DataMappingException : Exception
    {
        /// <summary>
        /// Only this constructor exists, so callers supply both a message and an inner exception
        /// argument.
        /// </summary>
        public DataMappingException(string message, Exception innerException) : base(message, innerException) { }
    }
}
