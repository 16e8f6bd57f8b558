/*
 * Runs PostgreSQL backup and restore for the database described by the Settings singleton, handing
 * the process work to PGUtilsAPI and logging start and finish through log4net. Each run creates
 * its own PGUtilsAPI and attaches OnLogFileCreated so the utility's log path is recorded. The
 * handler is detached in finally even when the utility throws. The version helpers parse the
 * output of the utility's -V call as a Version and compare only major numbers against the open
 * server connection.
 */
using log4net;
using Npgsql;
using OBVEVO.Common;
using System;
using System.Data;
using System.IO;

namespace OBVEVO.Data.CS.PGBackup
{
    /// <summary>
    /// Класс, содержащий методы для создания резервной копии базы данных PostgreSQL и восстановления из этой копии
    /// </summary>  
    public class PgUtilsWorker
    {
        /// <summary>
        /// One logger shared by all static methods, including OnLogFileCreated.
        /// </summary>
        private static ILog _log = LogManager.GetLogger(typeof(PgUtilsWorker));

        /// <summary>
        /// Создаёт резервную копию базы данных
        /// </summary>
        /// <param name="filePath">Путь для размещения результирующего файла</param>
        public static void MakeBackup(string filePath)
        {
            // Connection values and the utilities folder are read from Settings at call time, so a
            // change to Settings applies to the next backup.
            string server = Settings.Instance.PGDBServer;
            string port = Settings.Instance.PGDBPort;
            string dbname = Settings.Instance.PGDBName;
            string username = Settings.Instance.PGDBUser;
            string password = Settings.Instance.PGDBPassword;
            string utilPath = Settings.Instance.PgUtilsDir;
            var pgUtilsApi = new PGUtilsAPI();
            try
            {
                // Subscribed inside try so that finally always detaches it; the event fires before
                // pg_dump starts, so the log path is recorded even when the dump fails.
                pgUtilsApi.LogFileCreated += OnLogFileCreated;
                _log.Info($"Запускаем утилиту создания резервной копии PostgreSQL");
                // Throws when pg_dump exits with a non-zero code, with the error lines from its
                // log in the message; the finish entry below is then not logged.
                pgUtilsApi.Backup(filePath, server, port, dbname, username, password, utilPath);
                _log.Info($"Завершили создание резервной копии PostgreSQL");
            }
            finally
            {
                pgUtilsApi.LogFileCreated -= OnLogFileCreated;
            }
        }

        /// <summary>
        /// Восстановление базы данных из резервной копии
        /// </summary>
        /// <param name="filePath">Путь к файлу резервной копии</param>
        public static void RestoreFromBackup(string filePath)
        {
            string server = Settings.Instance.PGDBServer;
            string port = Settings.Instance.PGDBPort;
            string dbname = Settings.Instance.PGDBName;
            string username = Settings.Instance.PGDBUser;
            string password = Settings.Instance.PGDBPassword;
            string utilPath = Settings.Instance.PgUtilsDir;
            var pgUtilsApi = new PGUtilsAPI();

            try
            {
                pgUtilsApi.LogFileCreated += OnLogFileCreated;
                _log.Info($"Запускаем утилиту создания резервной копии PostgreSQL");
                // Runs pg_restore with -c and -1, dropping existing objects and applying the dump
                // in one transaction; a non-zero exit raises an exception carrying the translated
                // error lines.
                pgUtilsApi.Restore(filePath, server, port, dbname, username, password, utilPath);
                _log.Info($"Завершили создание резервной копии PostgreSQL");
            }
            finally
            {
                pgUtilsApi.LogFileCreated -= OnLogFileCreated;
            }
        }

        /// <summary>
        /// Возвращает версию найденной консольной утилиты pg_dump.exe
        /// </summary>
        public static Version GetBackupUtilVersion()
        {
            // The path is built from PgUtilsDir at call time; GetUtilVersion throws
            // FileNotFoundException when pg_dump.exe is not there.
            return GetPgUtilVersion(Path.Combine(OBVEVO.Common.Settings.Instance.PgUtilsDir, "pg_dump.exe"));
        }

        /// <summary>
        /// Возвращает версию найденной консольной утилиты pg_restore.exe
        /// </summary>
        public static Version GetRestoreUtilVersion()
        {
            return GetPgUtilVersion(Path.Combine(OBVEVO.Common.Settings.Instance.PgUtilsDir, "pg_restore.exe"));
        }

        /// <summary>
        /// Версия сервера базы данных
        /// </summary>
        /// <returns></returns>
        public static Version GetDbServerVersion(IDbConnection dbConn)
        {
            // The server version is read only from an Npgsql connection that is already open; any
            // other connection type, or a closed connection, throws.
            if (!(dbConn is NpgsqlConnection))
                throw new Exception("Неверный тип подключения к базе данных");
            NpgsqlConnection postgreConn = (NpgsqlConnection)dbConn;
            if (postgreConn.State == ConnectionState.Open)
            { 
                // The ServerVersion text is parsed directly by Version, so "12.4" becomes 12.4,
                // and text that Version cannot parse makes this throw.
                return new Version(((NpgsqlConnection)dbConn).ServerVersion);
            }
            else
            {
                throw new Exception("Соединение с базой PostgreSQL не открыто");
            }
        }

        public static void CheckPostgresServerAndUtilVersions(IDbConnection dbConn, string utilPath)
        {
            Version postgreServerVersion = GetDbServerVersion(dbConn);
            Version pgUtilVersion = GetPgUtilVersion(utilPath);
            // Only the major numbers count. A 14.x server with a 13.x utility throws, while a 13.x
            // server with a 16.x or 13.y utility passes.
            if (postgreServerVersion.Major > pgUtilVersion.Major)
            {
                throw new ServerVersionMismatchException("Произошла ошибка при сравнении версий сервера базы данных и утилиты postgresql");
            }
        }

        /// <summary>
        /// Возвращает версию консольной утилиты
        /// </summary>
        /// <param name="utilPath"></param>
        /// <returns></returns>
        private static Version GetPgUtilVersion(string utilPath)
        {
            PGUtilsAPI api = new PGUtilsAPI();
            // GetUtilVersion returns the first dotted number in the -V output, for example "15.3".
            // Version needs two to four parts, so a match outside that range throws here.
            return new Version(api.GetUtilVersion(utilPath));
        }

        /// <summary>
        /// Public and static, so it can be attached to any PGUtilsAPI instance; it only records the
        /// log path.
        /// </summary>
        public static void OnLogFileCreated(object sender, PGUtilsLogCreatedEventArgs e)
        {
            _log.InfoFormat("Лог утилиты будет сохранён в файл: {0}", e.LogFilePath);
        }
    }

    /// <summary>
    /// Исключение, когда версия сервера и версия утилиты не совпадают
    /// </summary>
    public class ServerVersionMismatchException : Exception
    {
        /// <summary>
        /// Thrown by CheckPostgresServerAndUtilVersions when the server's major version is greater
        /// than the utility's; other failures in that check surface as other exception types.
        /// </summary>
        public ServerVersionMismatchException(string message) : base(message)
        {
            
        }

        public ServerVersionMismatchException(string message, Exception ex): base(message, ex)
        {
           
        }
    }

}
