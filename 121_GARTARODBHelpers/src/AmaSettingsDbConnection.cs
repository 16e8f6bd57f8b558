/*
 * Builds database connections and connection strings from an XML settings file in the user's
 * APPDATA folder. Each public entry point reads the file again and takes the DBTYPE tag. It then
 * builds either MS Access (OleDb) settings for "MA" or PostgreSQL settings for "PG", and
 * DbConnectionUtils turns these into a string or a connection. UseConnectionPool is the only state
 * both settings builders read, so set it before asking for a connection. Each tag lookup takes the
 * first element with that name anywhere in the document.
 */
using Npgsql;
using System;
using System.Data;
using System.Data.OleDb;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Xml;

namespace GARTARO.DBHelpers
{
    /// <summary>
    /// Получение подключения к базе данных через файл конфигурации (настроек)
    /// </summary>
    public class AmaSettingsDbConnection : IDBConnectionFactory
    {
        /// <summary>
        /// Отвечает за использование Connection Pool.
        /// </summary>
        public bool UseConnectionPool { get; set; }

        /// <summary>
        /// Получить строку подключения по настройкам.
        /// </summary>
        /// <returns></returns>
        public string GetConnectionString()
        {
            // The file is read on every call, so an edited settings file takes effect on the next
            // call without a restart.
            var xDoc = ReadSettingsFile();
            string dbType = GetDbType(xDoc);
            // The match is exact and case-sensitive after trimming. "ma", an unknown value, a
            // missing tag or a missing file all reach the default branch and throw
            // NotSupportedException.
            switch (dbType)
            {
                case "MA":
                    var msAccessConnectionSettings = GetMsAccessConfigDbPath(xDoc);
                    return DbConnectionUtils.GetMAConnectionString(msAccessConnectionSettings);
                case "PG":
                    var postgresConnectionSettings = GetPostgresSettingsFromConfig(xDoc);
                    return DbConnectionUtils.GetPGConnectionString(postgresConnectionSettings);
                default:
                    throw new NotSupportedException("Данный тип подключения не поддерживается.");
            }
        }

        /// <summary>
        /// Получить экземпляр подключения к базе данных AMA.
        /// </summary>
        /// <returns></returns>
        public IDbConnection GetConnection()
        {
            // Same dispatch as GetConnectionString, but it returns a connection object built from
            // the same settings.
            var xDoc = ReadSettingsFile();
            string dbType = GetDbType(xDoc);
            switch (dbType)
            {
                case "MA":
                    var msAccessConnectionSettings = GetMsAccessConfigDbPath(xDoc);
                    return DbConnectionUtils.GetMAConnection(msAccessConnectionSettings);
                case "PG":
                    var postgresConnectionSettings = GetPostgresSettingsFromConfig(xDoc);
                    return DbConnectionUtils.GetPGConnection(postgresConnectionSettings);
                default:
                    throw new NotSupportedException("Данный тип подключения не поддерживается.");
            }
        }

        /// <summary>
        /// Unlike the public methods, this variant demands one database type and throws
        /// ArgumentException for any other, including an empty type.
        /// </summary>
        internal string GetMSAccessConnectionStringByConfig()
        {
            var xDoc = ReadSettingsFile();
            string dbType = GetDbType(xDoc);
            if (dbType == "MA")
            {
                var msAccessConnectionSettings = GetMsAccessConfigDbPath(xDoc);
                return DbConnectionUtils.GetMAConnectionString(msAccessConnectionSettings);
            }
            else
                throw new ArgumentException("В настройках подключения к базе данных должен быть выбран тип базы данных MS Access.");
        }

        internal string GetPostgresConnectionStringByConfig()
        {
            var xDoc = ReadSettingsFile();
            string dbType = GetDbType(xDoc);
            if (dbType == "PG")
            {
                var postgresConnectionSettings = GetPostgresSettingsFromConfig(xDoc);
                return DbConnectionUtils.GetPGConnectionString(postgresConnectionSettings);
            }
            else
                throw new ArgumentException("В настройках подключения к базе данных должен быть выбран тип базы данных PostgreSQL.");
        }

        /// <summary>
        /// Получить тип подключения к базе данных.
        /// </summary>
        /// <returns></returns>
        public string GetDbType()
        {
            var xDoc = ReadSettingsFile();
            return GetDbType(xDoc);
        }

        /// <summary>
        /// Gives an empty string when the tag or the whole file is missing, because LoadXmlTagValue
        /// never returns null.
        /// </summary>
        private string GetDbType(XmlDocument xDoc)
        {
            string dbType = LoadXmlTagValue(xDoc, "DBTYPE");
            return string.IsNullOrEmpty(dbType)
                ? dbType
                : dbType.Trim();
        }

        /// <summary>
        /// DbPath prefers REPLICADBPATH, then DBPATH, then the default file under PUBLIC. For
        /// example, DBPATH "\\srv\a.mdb" with an empty REPLICADBPATH gives "\\srv\a.mdb". Compact
        /// mode is always off, and pooling follows UseConnectionPool.
        /// </summary>
        private MSAccessConnectionSettings GetMsAccessConfigDbPath(XmlDocument xDoc)
        {
            string dbPath = LoadXmlTagValue(xDoc, "DBPATH"); // Path to Source DB (File Server Network)
            if (string.IsNullOrEmpty(dbPath))
                dbPath = GetDefaultDbPath();

            string replicaDbPath = LoadXmlTagValue(xDoc, "REPLICADBPATH"); // Path to Replica DB (User Machine). FileName.mdb

            var result = new MSAccessConnectionSettings()
            {
                DbPath = string.IsNullOrEmpty(replicaDbPath) ? dbPath?.Trim() : replicaDbPath.Trim(),
                IsCompactMode = false,
                Pooling = UseConnectionPool,
                DbPassword = "<DB_PASSWORD>"
            };

            return result;
        }

        private PostgresConnectionSettings GetPostgresSettingsFromConfig(XmlDocument xDoc)
        {
            var result = new PostgresConnectionSettings();

            result.Hostname = LoadXmlTagValue(xDoc, "DBSERVER");

            // int.TryParse sets port to 0 on failure, so a missing or non-numeric DBPORT ("abc")
            // gives port 0, while "5432" gives 5432.
            int port = 0;
            int.TryParse(LoadXmlTagValue(xDoc, "DBPORT"), out port);
            result.Port = port;

            result.DbName = LoadXmlTagValue(xDoc, "DBNAME");

            result.Username = LoadXmlTagValue(xDoc, "DBUSER");

            result.Password = LoadXmlTagValue(xDoc, "DBPASSWORD");
            // Only the exact text "True" (bool.TrueString) enables SSL; "true" or "1" leave it
            // off.
            result.UseSsl = (LoadXmlTagValue(xDoc, "SSL") == bool.TrueString);

            // With pooling on, the pool holds 1 to 10 connections; with pooling off, both sizes
            // are set to 0.
            if (UseConnectionPool)
            {
                result.Pooling = true;
                result.MinPoolSize = 1;
                result.MaxPoolSize = 10;
            }
            else
            {
                result.Pooling = false;
                result.MinPoolSize = 0;
                result.MaxPoolSize = 0;
            }
            result.ApplicationName = GetApplicationName();
            return result;
        }

        /// <summary>
        /// Имя приложения.
        /// </summary>
        /// <param name="additionalDesignation">Дополнительное обозначение.</param>
        /// <returns></returns>
        protected virtual string GetApplicationName(string additionalDesignation = null)
        {
            var version = new Version(FileVersionInfo.GetVersionInfo(new Uri(Assembly.GetExecutingAssembly().CodeBase).LocalPath).ProductVersion);
            string AMAversion = $"{version.Major}.{version.Minor}.{version.MajorRevision}";

            // The result is a fixed prefix and the version, with the designation between them when
            // it is given.
            if (string.IsNullOrEmpty(additionalDesignation))
                return $"AMA {AMAversion}";
            else
                return $"AMA {additionalDesignation} {AMAversion}";
        }

        /// <summary>
        /// Never returns null: it yields an empty string for a null document, an absent tag or
        /// empty text, and otherwise the first match's trimmed InnerText.
        /// </summary>
        private string LoadXmlTagValue(XmlDocument doc, string tag)
        {
            var tagType = doc?.GetElementsByTagName(tag);
            if (tagType != null && tagType.Count > 0)
            {
                var type = tagType[0];
                if (type != null && !string.IsNullOrEmpty(type.InnerText))
                {
                    return type.InnerText.Trim();
                }
                return string.Empty;
            }

            return string.Empty;
        }

        /// <summary>
        /// Returns null when the file is absent, and callers then see every tag as empty. A
        /// malformed file makes Load throw an XmlException.
        /// </summary>
        private XmlDocument ReadSettingsFile()
        {
            string configPath = GetConfigPath();
            if (File.Exists(configPath))
            {
                var doc = new XmlDocument();
                doc.Load(configPath);
                return doc;
            }
            return null;
        }

        private string GetConfigPath()
        {
            return Path.Combine(Environment.GetEnvironmentVariable("APPDATA"), "EvvoTo\\AMA\\settings.config");
        }

        private string GetDefaultDbPath()
        {
            // Fallback Access database path under the PUBLIC folder, used only when DBPATH is
            // empty.
            return Path.Combine(Environment.GetEnvironmentVariable("PUBLIC"), "Documents\\LORDATEC\\ama.mdb");
        }
    }
}
