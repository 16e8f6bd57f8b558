/*
 * Builds ADO.NET connections for two back ends, OLE DB (Jet) and PostgreSQL through Npgsql, either
 * from explicit settings or from a replaceable IDBConnectionFactory. The static constructor
 * installs the default factory and then reads two app settings into process-wide flags. Every
 * ...ByConfig method, and IsDbPg, calls the current factory delegate afresh, so a factory set with
 * SetDbConnectionFactory applies to all later calls. Several creation paths log the caller's stack
 * trace when LogStackTraceOnCreatePGConnection is on. ClearConnectionPools empties the pools of
 * both providers.
 */
using GARTARO.DBHelpers.Externals;
using log4net;
using Npgsql;
using System;
using System.Data;
using System.Data.Common;
using System.Data.OleDb;
using System.Configuration;
using System.Text;

namespace GARTARO.DBHelpers
{
    /// <summary>
    /// Класс работы с подключениями через IDbConnection 
    /// </summary>
    public class DbConnectionUtils
    {
        /// <summary>
        /// Shared logger, used only by the stack-trace logging helper at the end of the class.
        /// </summary>
        private static ILog _log = LogManager.GetLogger(typeof(DbConnectionUtils));

        /// <summary>
        /// Off by default; the static constructor may switch it on from app settings. Both logging
        /// helpers check it first, so logging costs nothing when it is off.
        /// </summary>
        public static bool LogStackTraceOnCreatePGConnection { get; set; } = false;

        /// <summary>
        /// Read each time the default factory is created, so a later change affects connections
        /// made afterwards by the default factory, but not those from a factory installed through
        /// SetDbConnectionFactory.
        /// </summary>
        public static bool UseConnectionPool { get; set; } = true;


        public const string DB_MA = "MA";

        /// <summary>
        /// IsDbPg compares this value with the factory's GetDbType result using case-sensitive
        /// string equality, so "pg" would not match.
        /// </summary>
        public const string DB_PG = "PG";

        /// <summary>
        /// Held as a delegate and invoked on every config-based call, so the default yields a new
        /// AmaSettingsDbConnection each time. It is one static field shared by all threads, with no
        /// locking.
        /// </summary>
        private static Func<IDBConnectionFactory> GetDbConnectionFactory;
        /// <summary>
        /// Property initializers run before this body, so values read from app settings override
        /// the defaults. The body runs once, on first use of the class, so the settings are read
        /// only then.
        /// </summary>
        static DbConnectionUtils()
        {
            GetDbConnectionFactory = GetDefaultDbConnectionFactory;
            ReadAppConfigurationSettings();
        }

        private static void ReadAppConfigurationSettings()
        {
            var logStackTraceString = System.Configuration.ConfigurationManager.AppSettings["GARTARO.DBHelpers.LogStackTraceOnCreatePGConnection"];
            bool parced;
            // A missing or unparsable value (null, "yes") makes TryParse return false and keeps
            // the default; "true" or "False" in any letter case parse.
            if (bool.TryParse(logStackTraceString, out parced))
            {
                LogStackTraceOnCreatePGConnection = parced;
            }

            var useConnectionPoolString = System.Configuration.ConfigurationManager.AppSettings["GARTARO.DBHelpers.UseConnectionPool"];
            if (bool.TryParse(useConnectionPoolString, out parced))
            {
                UseConnectionPool = parced;
            }
        }


        /// <summary>
        /// Copies UseConnectionPool as it stands at call time, not as it was at static
        /// construction.
        /// </summary>
        private static IDBConnectionFactory GetDefaultDbConnectionFactory()
        {
            return new AmaSettingsDbConnection()
            {
                UseConnectionPool = UseConnectionPool
            };
        }

        /// <summary>
        /// Replaces the factory for the whole process: later ...ByConfig calls and IsDbPg use it,
        /// while connections already handed out are unaffected.
        /// </summary>
        public static void SetDbConnectionFactory(Func<IDBConnectionFactory> createConnectionFactoryFunc)
        {
            GetDbConnectionFactory = createConnectionFactoryFunc;
        }


        /// <summary>
        /// Получить строку подключения для мастер-аккаунта. Остальные параметры берутся по умолчанию
        /// </summary>
        public static string GetMAConnectionString(string dbPath)
        {
            var encryptedDbPassword = "<MDB_PASSWORD>";
            // Fixed defaults: no pooling and no compact mode, so the string gets Mode=Share Deny
            // None and no OLE DB Services entry.
            return GetMAConnectionString(new MSAccessConnectionSettings()
            {
                DbPath = dbPath,
                DbPassword = encryptedDbPassword,
                Pooling = false,
                IsCompactMode = false
            });
        }

        public static string GetMAConnectionString(MSAccessConnectionSettings mdbSettings)
        {
            // Example: DbPath "db.mdb", password "p", both flags false gives
            // Provider=Microsoft.Jet.OLEDB.4.0;Data Source="db.mdb";Mode=Share Deny None;Jet
            // OLEDB:Database Password="p";Jet OLEDB:Encrypt Database=True; and a null DbPath
            // leaves the quotes empty.
            var strBuilder = new StringBuilder();
            strBuilder.Append("Provider=Microsoft.Jet.OLEDB.4.0;");
            strBuilder.AppendFormat("Data Source=\"{0}\";", mdbSettings.DbPath ?? ""); //Путь к базе MA
            if (!mdbSettings.IsCompactMode)//Если не пользуемся временной базой
            {
                strBuilder.Append("Mode=Share Deny None;");
            }
            // The password is written verbatim between double quotes, without escaping; a null or
            // empty password gives an empty quoted value.
            strBuilder.Append(@"Jet OLEDB:Database Password=""");//Пароль к MDB
            if (!string.IsNullOrEmpty(mdbSettings.DbPassword))
            {
                strBuilder.Append(mdbSettings.DbPassword);
            }
            else
            {
                strBuilder.Append(mdbSettings.DbPassword ?? "");
            }
            strBuilder.Append(@""";");
            // Compact mode swaps the share-mode entry for Engine Type=5, so the two never appear
            // together.
            if (mdbSettings.IsCompactMode)
            {
                strBuilder.Append("Jet OLEDB:Engine Type=5;");//Используем формат сжатия для работы с сетью
            }
            strBuilder.Append("Jet OLEDB:Encrypt Database=True;");//Шифруем базу
            // When Pooling is false nothing is added, which leaves the provider's own services
            // setting in force.
            if (mdbSettings.Pooling)
            {
                strBuilder.Append("OLE DB Services = -1;"); //Использовать пул подключений
            }
            return strBuilder.ToString();
        }

        public static IDbConnection GetMAConnection(MSAccessConnectionSettings maSettings)
        {
            return new OleDbConnection(GetMAConnectionString(maSettings));
        }

        /// <summary>
        /// Uses the string exactly as given and does no stack-trace logging.
        /// </summary>
        public static IDbConnection GetMAConnection(string connStr)
        {
            return new OleDbConnection(connStr);
        }

        /// <summary>
        /// Строка соединения с PG
        /// </summary>
        public static string GetPGConnectionString(string server, int port, string dbName, string username, string password, bool useSSL)
        {
            return GetPGConnectionString(new PostgresConnectionSettings()
            {
                Hostname = server,
                Port = port,
                DbName = dbName,
                Username = username,
                Password = password,
                UseSsl = useSSL
            });
        }

        public static string GetPGConnectionString(PostgresConnectionSettings connectionSettings)
        {
            var builder = new NpgsqlConnectionStringBuilder();
            builder.Host = connectionSettings.Hostname;
            builder.Port = connectionSettings.Port;
            builder.Database = connectionSettings.DbName;
            builder.Username = connectionSettings.Username;
            builder.Password = connectionSettings.Password;
            builder.ApplicationName = connectionSettings.ApplicationName;
           
            builder.Pooling = connectionSettings.Pooling;
            // 0 means no command timeout, so long queries are never cut off by the client.
            builder.CommandTimeout = 0;

            // Pool sizes are copied only when pooling is on; otherwise the builder keeps its own
            // defaults for them.
            if (connectionSettings.Pooling)
            {
                builder.MaxPoolSize = connectionSettings.MaxPoolSize;
                builder.MinPoolSize = connectionSettings.MinPoolSize;
            }

            // Only two modes are ever produced: Require when UseSsl is set, Disable otherwise.
            builder.SslMode = connectionSettings.UseSsl ? SslMode.Require : SslMode.Disable;

            return builder.ToString();
        }

        /// <summary>
        /// Returns an unopened connection that the caller must open and dispose. It logs the
        /// creation stack trace when that is enabled, which the string overload below does not.
        /// </summary>
        public static IDbConnection GetPGConnection(PostgresConnectionSettings connectionSettings)
        {
            var conn = new NpgsqlConnection(GetPGConnectionString(connectionSettings));
            WriteStackTraceToLogAboutPGConnectionCreate(conn);
            return conn;
        }

        public static IDbConnection GetPGConnection(string connString)
        {
            return new NpgsqlConnection(connString);
        }

        /// <summary>
        /// The factory may return a connection of either provider; the stack trace is logged only
        /// for one that DBCommandsHelper.IsPostgresql accepts.
        /// </summary>
        public static IDbConnection GetConnectionByConfig()
        {
            var conn = GetDbConnectionFactory().GetConnection();
            WriteStackTraceToLogAboutPGConnectionCreate(conn);
            return conn;
        }

        /// <summary>
        /// The caller owns the opened connection and must close or dispose it; an exception from
        /// Open propagates to the caller.
        /// </summary>
        public static IDbConnection GetAndOpenConnectionByConfig()
        {
            var conn = GetConnectionByConfig();
            conn.Open();
            return conn;
        }

        public static string GetConnectionStringByConfig()
        {
            return GetDbConnectionFactory().GetConnectionString();
        }

        public static IDbConnection GetMAConnectionByConfig()
        {
            // The factory's connection string is used as-is here. GetConnectionStringByConfig,
            // GetMAConnectionStringByConfig and GetPGConnectionStringByConfig all return the same
            // GetConnectionString result.
            return new OleDbConnection(GetMAConnectionStringByConfig());
        }

        public static string GetMAConnectionStringByConfig()
        {
            return GetDbConnectionFactory().GetConnectionString();
        }

        public static IDbConnection GetPGConnectionByConfig()
        {
            var conn = new NpgsqlConnection(GetPGConnectionStringByConfig());
            WriteStackTraceToLogAboutPGConnectionCreate(conn);
            return conn;
        }

        public static string GetPGConnectionStringByConfig()
        {
            return GetDbConnectionFactory().GetConnectionString();
        }

        public static string GetConnectionTypeByConfig()
        {
            return GetDbConnectionFactory().GetDbType();
        }

        /// <summary>
        /// Проверяет, что настройки приложения указывают на то, что используется Postgresql
        /// </summary>
        public static bool IsDbPg()
        {
            return GetConnectionTypeByConfig() == DB_PG;
        }

        /// <summary>
        /// Each provider is cleared in its own try block, so a failure in one does not skip the
        /// other. Every exception is swallowed, so the call does not throw from these clears.
        /// </summary>
        public static void ClearConnectionPools()
        {
            //очищаем пулы подключений MS Acccess
            try
            {
                OleDbConnection.ReleaseObjectPool();
            }
            catch { }

            try
            {
                //Трай - кэтчами оборачиваем, потому что не исключено, что библиотека Npgsql может остутствовать в приложении, в котором используется данная библиотека GARTARO.DBHelpers
                //очищаем пулы подключений Postgresql
                NpgsqlConnection.ClearAllPools();
            }
            catch { }
        }

        private static void WriteStackTraceToLogAboutPGConnectionCreate(IDbConnection conn)
        {
            // Checks the flag and the connection kind before casting. The NpgsqlConnection
            // overload repeats the flag check so that it can also be called directly.
            if (LogStackTraceOnCreatePGConnection && DBCommandsHelper.IsPostgresql(conn))
            {
                WriteStackTraceToLogAboutPGConnectionCreate(conn as NpgsqlConnection);
            }
        }

        private static void WriteStackTraceToLogAboutPGConnectionCreate(NpgsqlConnection conn)
        {
            if (LogStackTraceOnCreatePGConnection)
            {
                // Parses the connection string back only to read ApplicationName for the log line;
                // Environment.StackTrace also contains this helper's own frames.
                var connBuidler = new NpgsqlConnectionStringBuilder(conn.ConnectionString);
                _log.DebugFormat("Creating connection with application name '{0}' from stacktrace: \r\n {1}", connBuidler.ApplicationName, Environment.StackTrace);
            }
        }
    }
}
