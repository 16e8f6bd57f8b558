/*
 * Static entry points that read database settings from AppConfig and drive ExternalToolRunner to
 * restore a backup, export data, and read tool and server versions. Each run gets a fresh runner
 * whose LogFileCreated event logs the log-file path through log4net. The handler is detached in a
 * finally block, even when the tool throws. CheckServerVersion compares the major version of an
 * open Npgsql server with that of a given executable.
 */
using AmaCore;
using App.Resources;
using log4net;
using Npgsql;
using System;
using System.Data;
using System.IO;

namespace App.DocumentScanning
{
    public class ToolFacade
    {
        /// <summary>
        /// Восстановить базу данных
        /// </summary>
        /// <param name="backupPath">Архив с дампом</param>
        public static void RunTool(string backupPath)
        {
            string server = AppConfig.Instance().DbServer;
            string port = AppConfig.Instance().DbPort;
            string dbName = AppConfig.Instance().DbName;
            string username = AppConfig.Instance().DbUser;
            string password = AppConfig.Instance().DbPassword;
            string pgToolsDir = AppConfig.Instance().DefaultTemplateFolder;

            ExternalToolRunner tools = new ExternalToolRunner();
            tools.LogFileCreated += new EventHandler<MessageEventArgs>(OnLogFileCreated);
            // The finally block runs whether or not the tool throws; its exception still reaches
            // the caller.
            try
            {
                Logger.Info(StringTable.ToolStartedMessage());
                tools.Execute(backupPath, server, port, dbName, username, password, pgToolsDir);
                Logger.Info(StringTable.ToolFinishedMessage());
            }
            finally
            {
                // A new delegate to the same static method compares equal to the one added, so
                // this removes the earlier subscription.
                tools.LogFileCreated -= new EventHandler<MessageEventArgs>(OnLogFileCreated);
            }
        }

        /// <summary>
        /// Выгрузить данные из базы данных
        /// </summary>
        /// <param name="dataPath">Архив с экспортом</param>
        public static void RunToolWithEnvironment(string dataPath)
        {
            string server = AppConfig.Instance().DbServer;
            string port = AppConfig.Instance().DbPort;
            string dbName = AppConfig.Instance().DbName;
            string username = AppConfig.Instance().DbUser;
            string password = AppConfig.Instance().DbPassword;
            string pgToolsDir = AppConfig.Instance().DefaultTemplateFolder;
            ExternalToolRunner tools = new ExternalToolRunner();
            tools.LogFileCreated += new EventHandler<MessageEventArgs>(OnLogFileCreated);
            // Same subscribe, run and detach sequence as RunTool, using the upload tool.
            try
            {
                Logger.Info(StringTable.ToolStartedMessage());
                tools.ExecuteWithEnvironment(dataPath, server, port, dbName, username, password, pgToolsDir);
                Logger.Info(StringTable.ToolFinishedMessage());
            }
            finally
            {
                tools.LogFileCreated -= new EventHandler<MessageEventArgs>(OnLogFileCreated);
            }
        }

        /// <summary>
        /// Получить версию утилиты восстановления
        /// </summary>
        public static Version GetToolVersion()
        {
            // The version is read by running the executable in DefaultTemplateFolder and parsing
            // its output, not from file metadata.
            return GetExeVersion(Path.Combine(AppConfig.Instance().DefaultTemplateFolder, StringTable.RestoreToolFileName()));
        }

        /// <summary>
        /// Получить версию upload
        /// </summary>
        public static Version GetSecondToolVersion()
        {
            return GetExeVersion(Path.Combine(AppConfig.Instance().DefaultTemplateFolder, StringTable.UploadToolFileName()));
        }

        /// <summary>
        /// Получить версию postgres из БД
        /// </summary>
        /// <param name="connection">Подключение к БД</param>
        public static Version GetServerVersion(IDbConnection connection)
        {
            // Only Npgsql connections are accepted, and the connection must already be open, since
            // ServerVersion is read from it.
            if (!(connection is NpgsqlConnection))
                throw new Exception(StringTable.NotPostgresConnectionError());

            NpgsqlConnection cnn = (NpgsqlConnection)connection;
            if (cnn.State == ConnectionState.Open)
                return new Version(cnn.ServerVersion);
            else
                throw new Exception(StringTable.ConnectionNotOpenError());
        }

        /// <summary>
        /// Проверяет версию postgres. Если обнаружено несоответствие, то выбрасывается исключение
        /// </summary>
        /// <param name="connection">Подключение к БД</param>
        /// <param name="postgresPath">Файл postgres.exe</param>
        public static void CheckServerVersion(IDbConnection connection, string postgresPath)
        {
            Version dbVersion = GetServerVersion(connection);
            Version postgresVersion = GetExeVersion(postgresPath);
            // Only major versions are compared: a server at 12.x against an executable at 11.y
            // throws, while equal majors or an older server pass.
            if (dbVersion.Major > postgresVersion.Major)
                throw new ToolException(StringTable.VersionMismatchError());
        }

        /// <summary>
        /// Получает версию postgres
        /// </summary>
        private static Version GetExeVersion(string exePath)
        {
            ExternalToolRunner tools = new ExternalToolRunner();
            // new Version throws if the captured text does not parse as a version.
            return new Version(tools.RunAndCaptureMatch(exePath));
        }

        /// <summary>
        /// Обработчик события получения пути к файлу лога
        /// </summary>
        public static void OnLogFileCreated(object sender, MessageEventArgs e)
        {
            Logger.InfoFormat(StringTable.LogFileMessageFormat(), e.Message);
        }
        /// <summary>
        /// As the only static field, it is initialized before any static method of the class runs,
        /// even though it is declared last.
        /// </summary>
        private static ILog Logger = LogManager.GetLogger(typeof(ToolFacade));
    }
}
