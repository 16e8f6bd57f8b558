/*
 * Builds a connection string and opens a connection, either to an Access file through the Jet OLE
 * DB provider or to a PostgreSQL server through Npgsql, as chosen by DbTypes. The constructor
 * fixes the type: Unknown becomes MsAccess when a file path is given, and otherwise construction
 * fails. OpenConnection creates and opens a new provider connection, keeps it in a field and
 * returns it. Dispose closes and disposes that last connection. The static logger is shared with
 * DbCommands for error reporting.
 */
using System;
using System.Data;
using System.Data.OleDb;
using System.Text;
using SELRERA.DB.Interfaces;
using log4net;
using Npgsql;

// ReSharper disable InconsistentNaming

namespace SELRERA.DB
{
    /// <summary>
    ///     Класс обеспечивает доступ к подключению к БД
    /// </summary>
    public class Db : IDisposable
    {
        /// <summary>
        /// Shared logger; DbCommands writes its errors here as well.
        /// </summary>
        protected internal static readonly ILog Log = LogManager.GetLogger("DCNTDB");
        private readonly IDbConnectionInfo _model;
        /// <summary>
        /// Holds the most recent connection from OpenConnection so that Dispose can close it; each
        /// call replaces it.
        /// </summary>
        private IDbConnection _gConnection;

        /// <summary>
        ///     Инициализация подключения к БД
        /// </summary>
        /// <param name="model">параметры подключения к БД</param>
        public Db(IDbConnectionInfo model, DbTypes dbType = DbTypes.Unknown)
        {
            // Loads the log4net settings from the application configuration each time a Db is
            // constructed.
            log4net.Config.XmlConfigurator.Configure();

            DbType = dbType;

            // Example: Unknown with DbPath set gives MsAccess, and Unknown with an empty path
            // throws. Any explicit type, including Litedb, is kept as given.
            if (dbType == DbTypes.Unknown)
            {
                if (!string.IsNullOrEmpty(model.DbPath))
                    DbType = DbTypes.MsAccess;
                else
                    throw new Exception("Неизвестный тип базы данных");
            }
            else
            {
                DbType = dbType;
            }

            _model = model;
        }

        protected DbTypes DbType { get; private set; }

        public DbTypes GetDbConnectionType()
        {
            return DbType;
        }

        protected string GetDbConnectionString()
        {
            var dbConnectionType = GetDbConnectionType();

            switch (dbConnectionType)
            {
                // The constructor replaces or rejects Unknown, and only the constructor sets
                // DbType.
                case DbTypes.Unknown:
                    throw new ArgumentNullException("Неизвестный тип подключения к БД");
                case DbTypes.MsAccess:
                    return GetDbMaConnectionString();
                case DbTypes.PostgreSql:
                    return GetDbPgConnectionString();
                // Any remaining value, such as Litedb, gets the Access string.
                default:
                    return GetDbMaConnectionString();
            }
        }

        /// <summary>
        ///     Открытие подключения к БД
        /// </summary>
        /// <returns>Соединение</returns>
        public IDbConnection OpenConnection()
        {
            try
            {
                var dbConnectionType = GetDbConnectionType();

                switch (dbConnectionType){
                    case DbTypes.MsAccess:
                        _gConnection = new OleDbConnection(GetDbMaConnectionString());
                        break;
                    case DbTypes.PostgreSql:
                        _gConnection = new NpgsqlConnection(GetDbPgConnectionString());
                        break;
                    // Unlike GetDbConnectionString, this rejects every type other than the two
                    // with a provider.
                    default:
                        throw new ArgumentNullException("Неизвестный тип подключения к БД");
                }

                _gConnection.Open();
                return _gConnection;
            }
            catch (Exception e)
            {
                // Any failure, including a bad port or a refused login, is logged and rethrown
                // carrying only its message.
                Log.Error(e);
                throw new Exception($"Ошибка при попытке открыть подключение к БД: {e.Message}");
            }
        }

        private string GetDbMaConnectionString()
        {
            // The database password is put together from two fixed strings.
            var dbps = "<PASSWORD_SUFFIX>".ToCharArray();
            var mask1 = "<ACCESS_DB_PASSWORD>";
            var mask2 = new String(dbps);
            var mask = mask1 + mask2;
            var result = new StringBuilder();

            result.AppendFormat(
                "Provider=Microsoft.Jet.OLEDB.4.0;");
            var dBasePath = _model.DbPath;
            // An empty path falls back to a file named ama.mdb.
            if (string.IsNullOrEmpty(dBasePath))
                dBasePath = "ama.mdb";

            result.AppendFormat("Data Source=\"{0}\";", dBasePath);
            // Share Deny None lets other processes open the same file at the same time.
            result.AppendFormat("Mode=Share Deny None;");

            var password = mask;


            result.AppendFormat("Jet OLEDB:Database Password=\"{0}\";", password);
            result.AppendFormat("Jet OLEDB:Encrypt Database=True;");
            return result.ToString();
        }

        private string GetDbPgConnectionString()
        {
            var port = 0;
            // DbPort is text, so a null, empty or non-numeric value fails here before any
            // connection attempt.
            if (!int.TryParse(_model.DbPort, out port))
            {
                throw new ArgumentNullException("Неправильно указан порт для подключения к БД PostgreSQL");
            }

            // Zero turns off the Npgsql command timeout, so a statement can run without limit.
            const int commandTimeout = 0; // no timeout. 4 ever
            // With pooling off, each Close ends the server session itself.
            const bool pooling = false; // we just don't need pooling

            // Ssl true requires an encrypted session; false disables encryption.
            return new NpgsqlConnectionStringBuilder
                   {
                       ApplicationName = "SELRERA.DB",
                       Host = _model.DbServer,
                       Port = port,
                       Database = _model.DbName,
                       Username = _model.DbUser,
                       Password = _model.DbPassword,
                       CommandTimeout = commandTimeout,
                       Pooling = pooling,
                       SslMode = _model.Ssl
                             ? SslMode.Require
                             : SslMode.Disable
                   }
                  .ToString();
        }

        /// <summary>
        ///     Закрытие подключения к БД
        /// </summary>
        public void Dispose()
        {
            // Closes the connection only when it is open, then disposes whatever connection is
            // held. A Db that never opened one does nothing.
            if (_gConnection?.State == ConnectionState.Open) _gConnection.Close();

            _gConnection?.Dispose();
        }
    }
}
