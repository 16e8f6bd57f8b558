/*
 * Looks up per-client parameters by Guid, keeps them in two in-memory dictionaries, and hands them
 * to a background call that records an HTTP query through TokenApiClient. ProcessById and
 * ProcessByKey each check their dictionary and, on a miss, read one row through ReadParamsWithId
 * or ReadParams, which build their commands with CreateParamsWithIdCommand or CreateParamsCommand.
 * Both then pass the entry's three strings to QueueSave on every call, using empty strings when no
 * entry was found. QueueSave runs SaveHttpQuery on the thread pool, and SaveHttpQuery adds the two
 * values set on the shared Instance before calling SendQuery. The TokenApiClient is built from
 * DbUserDataConnection on the first save and reused afterwards, so that property must be set
 * before the first save runs.
 */
using System.Data;
using System.Text;
using gartaro.mod.seed2;
using log4net;
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Threading;
using App.Resources;

namespace App.Calendar2
{
    /// <summary>
    /// Клиент модуля проверки статусов ЕФРСБ
    /// </summary>
    public class ControlPersonCache
    {
        /// <summary>
        /// Logger named after the declaring type; it receives every error and debug message written
        /// below.
        /// </summary>
        ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        /// <summary>
        /// Entries keyed by the entry's own Id. ProcessByKey reads and fills this dictionary, and
        /// ProcessById also stores each row it reads here under the Id that its query returned.
        /// </summary>
        Dictionary<Guid, CacheEntry> _cacheClientParams = new Dictionary<Guid, CacheEntry>();
        /// <summary>
        /// Entries keyed by the Guid passed to ProcessById, which can differ from the entry's Id.
        /// The same CacheEntry object is stored in both dictionaries, so it is one shared instance
        /// and not a copy.
        /// </summary>
        Dictionary<Guid, CacheEntry> _cacheEfrsbGuidClientParams = new Dictionary<Guid, CacheEntry>();
        /// <summary>
        /// Класс-оболочка
        /// </summary>
        private class CacheEntry
        {
            /// <summary>
            /// Конструктор по умолчанию
            /// </summary>
            public CacheEntry()
            {
                // Defaults are empty strings, so a row with NULL columns still gives QueueSave
                // non-null values.
                DbUserDataConnection = String.Empty;
                MimelioSettingsSecurityString = String.Empty;
                Detail = String.Empty;
            }
            
            /// <summary>
            /// Id, связанный со строкой соединения
            /// </summary>
            public Guid Id { get; set; }

            /// <summary>
            /// Строка подключения к базе пользователей системы
            /// </summary>
            public String DbUserDataConnection { get; set; }
            
            /// <summary>
            /// Идентификатор пользователя
            /// </summary>
            public String MimelioSettingsSecurityString { get; set; }

            /// <summary>
            /// Идентификатор Клиента, от имени которого выполняется обработка
            /// </summary>
            public String Detail { get; set; }
        }
        /// <summary>
        /// Экземпляр класса
        /// </summary>
        private static ControlPersonCache instance;

        /// <summary>
        /// Идентификатор Клиента, от имени которого выполняется обработка
        /// </summary>
        private String pMimelioSecurityStringValue;

        /// <summary>
        /// Идентификатор пользователя
        /// </summary>
        private String pMimelioSettingsSecurityString;

        /// <summary>
        /// Строка подключения к базе пользователей системы
        /// </summary>
        private String pDbUserDataConnection;
        
        /// <summary>
        /// Сервис для обработки запросов к API RSS
        /// </summary>
        private global::App.Clients.TokenApiClient _httpQueryLogService;

        /// <summary>
        /// Экземпляр класса
        /// </summary>
        public static ControlPersonCache Instance
        {
            get
            {
                // The object is created on the first read of Instance and returned on every read
                // after that.
                if (instance == null)
                {
                    instance = new ControlPersonCache();
                }
                return instance;
            }
        }

        /// <summary>
        /// Only settable from outside because the getter is private. SaveHttpQuery reads the value
        /// on each save, so a change applies to saves that run after it.
        /// </summary>
        public String MimelioSecurityStringValue
        {
            private get
            {
                return pMimelioSecurityStringValue;
            }
            set
            {
                pMimelioSecurityStringValue = value;
            }
        }

        /// <summary>
        /// Also read on each save and passed to SendQuery just before MimelioSecurityStringValue.
        /// </summary>
        public String MimelioSettingsSecurityString
        {
            private get
            {
                return pMimelioSettingsSecurityString;
            }
            set
            {
                pMimelioSettingsSecurityString = value;
            }
        }

        /// <summary>
        /// Read when SaveHttpQuery first creates the TokenApiClient. Setting it later changes only
        /// the value shown in the debug log, not the client that already exists.
        /// </summary>
        public String DbUserDataConnection
        {
            private get
            {
                return pDbUserDataConnection;
            }
            set
            {
                pDbUserDataConnection = value;
            }
        }

        /// <summary>
        /// Асинхронное обновление журнала HTTP запросов
        /// </summary>
        /// <param name="connection">Соединение</param>
        /// <param name="csGuid">Ключ</param>
        /// <param name="code">Тип вызываемого метода</param>
        /// <param name="transaction">Транзакция</param>
        public void ProcessById(IDbConnection connection, Guid csGuid, DocumentCode code, IDbTransaction transaction = null)
        {
            // Flow: cache hit, else one database read; a non-null result is stored in both
            // dictionaries; in every case one save is queued.
            CacheEntry cparams = null;
            // A hit in the Guid-keyed dictionary skips the database completely.
            if (_cacheEfrsbGuidClientParams.ContainsKey(csGuid))
            {
                cparams = _cacheEfrsbGuidClientParams[csGuid];
            }
            else
            {
                // The query returns the entry together with its Id, and that Id may differ from
                // csGuid.
                cparams = ReadParamsWithId(connection, csGuid, transaction);
                if (cparams != null)
                {
                    // The Id-keyed entry is replaced rather than added, because ProcessByKey may
                    // already have stored that Id, and Add would throw ArgumentException on a
                    // duplicate key.
                    if (_cacheClientParams.ContainsKey(cparams.Id))
                    {
                        _cacheClientParams[cparams.Id] = cparams;
                    }
                    else
                    {
                        _cacheClientParams.Add(cparams.Id, cparams);
                    }
                    // This branch runs only after ContainsKey(csGuid) returned false, so Add is
                    // used here.
                    _cacheEfrsbGuidClientParams.Add(csGuid, cparams);
                }
            }
            // A missing row or a failed read gives null. It is not cached, so the next call with
            // the same Guid queries the database again, and the save is still queued with three
            // empty strings.
            if (cparams != null)
            {
                QueueSave(cparams.MimelioSettingsSecurityString, cparams.DbUserDataConnection,
                        cparams.Detail, code);
            }
            else
            {
                QueueSave(string.Empty, string.Empty, string.Empty, code);
            }
        }

        /// <summary>
        /// Same flow as ProcessById, but it uses only the Id-keyed dictionary, and ReadParams sets
        /// csGuid itself as the Id. Entries cached by ProcessById are found here when csGuid equals
        /// their Id. Entries cached here are not visible to ProcessById, which looks up a different
        /// dictionary.
        /// </summary>
        public void ProcessByKey(IDbConnection connection, Guid csGuid, DocumentCode code, IDbTransaction transaction = null)
        {
            CacheEntry cparams = null;
            if (_cacheClientParams.ContainsKey(csGuid))
            {
                cparams = _cacheClientParams[csGuid];
            }
            else
            {
                // Null is not cached, so a key with no row is read again on every call.
                cparams = ReadParams(connection, csGuid, transaction);
                if (cparams != null)
                {
                    _cacheClientParams.Add(csGuid, cparams);
                }
            }
            if (cparams != null)
            {
                QueueSave(cparams.MimelioSettingsSecurityString, cparams.DbUserDataConnection,
                        cparams.Detail, code);
            }
            else
            {
                QueueSave(string.Empty, string.Empty, string.Empty, code);
            }
        }

        /// <summary>
        /// Асинхронное обновление журнала HTTP запросов
        /// </summary>
        /// <param name="securityString">Первое значение</param>
        /// <param name="connectionString">Второе значение</param>
        /// <param name="detail">Третье значение</param>
        /// <param name="code">Тип вызываемого метода</param>
        public void QueueSave(string securityString, string connectionString, string detail, DocumentCode code)
        {
            // This try covers only the act of queuing. Exceptions raised while the work item runs
            // are caught inside SaveHttpQuery.
            try
            {
                // The lambda captures the four arguments, so the work item uses the values from
                // this call. QueueSave returns without waiting for the send.
                ThreadPool.QueueUserWorkItem(new WaitCallback((object state) =>
                {
                    SaveHttpQuery(securityString, connectionString, detail, code);
                }
                    ));
            }
            catch (Exception exc)
            {
                log.Error(EFRSBClient_Resources.AsyncUpdateHttpQueryLogError, exc);
            }
        }

        private void SaveHttpQuery(string securityString, string connectionString, string detail, DocumentCode code)
        {
            try
            {
                // The client is created lazily on the first save and kept in the field for all
                // later saves.
                if (_httpQueryLogService == null)
                {
                    _httpQueryLogService = new global::App.Clients.TokenApiClient(DbUserDataConnection);
                }
                // The enum's numeric value is sent as text; for example, a DocumentCode whose
                // value is 3 becomes the string "3".
                int stagingObjectType = (int)code;

                //формируем строку stagingObjectType
                string methodType = stagingObjectType.ToString();

                log.DebugFormat(EFRSBClient_Resources.UpdateHttpQueryLogStart, new object[] { securityString, connectionString, detail, methodType, DbUserDataConnection });
                // Argument order is the three entry values, then the two properties set on the
                // instance, then the method type string.
                _httpQueryLogService.SendQuery(securityString, connectionString, detail, MimelioSettingsSecurityString,
                    MimelioSecurityStringValue, methodType);

                log.Debug(EFRSBClient_Resources.UpdateHttpQueryLogEnd);
            }
            catch (Exception exc)
            {
                // Errors are logged and not rethrown, because an exception that escapes a
                // thread-pool work item ends the process.
                log.Error(EFRSBClient_Resources.AsyncUpdateHttpQueryLogError, exc);
            }
        }


        /// <summary>
        /// Прочитать параметры подключения
        /// </summary>
        /// <param name="connection">Соединение</param>
        /// <param name="csGuid">Ключ</param>
        /// <param name="transaction">Транзакция</param>
        /// <returns>Параметры подключения</returns>
        private CacheEntry ReadParams(IDbConnection connection, Guid csGuid, IDbTransaction transaction = null)
        {
            // Any failure, such as a connection error or a column that is not a string, is logged
            // and turned into null. Callers treat that null the same way as a missing row.
            try
            {
                using (IDbCommand dbCommand = CreateParamsCommand(connection, csGuid))
                {
                    // The command joins the caller's transaction only when one is passed;
                    // otherwise its Transaction stays unset.
                    if (transaction != null)
                    {
                        dbCommand.Transaction = transaction;
                    }
                    using (IDataReader reader = dbCommand.ExecuteReader())
                    {
                        // Only the first row is used; any further rows are ignored.
                        if (reader.Read())
                        {
                            CacheEntry result = new CacheEntry();
                            // Columns are read by position: 0 is the settings string, 1 the
                            // connection string and 2 the detail. A NULL column keeps the empty
                            // default set by the constructor.
                            if (!reader.IsDBNull(0))
                            {
                                result.MimelioSettingsSecurityString = reader.GetString(0);
                            }
                            if (!reader.IsDBNull(1))
                            {
                                result.DbUserDataConnection = reader.GetString(1);
                            }
                            if (!reader.IsDBNull(2))
                            {
                                result.Detail = reader.GetString(2);
                            }

                            // This result set has no Id column, so the lookup key itself becomes
                            // the Id.
                            result.Id = csGuid;

                            return result;
                        }
                        else
                        {
                            return null;
                        }
                    }
                }
            }
            catch (Exception exc)
            {
                log.Error(EFRSBClient_Resources.AsyncUpdateHttpQueryLogError, exc);
                return null;
            }
        }

        /// <summary>
        /// Прочитать параметры подключения вместе с их Id
        /// </summary>
        /// <param name="connection">Соединение</param>
        /// <param name="csGuid">Ключ</param>
        /// <param name="transaction">Транзакция</param>
        /// <returns>Параметры подключения</returns>
        private CacheEntry ReadParamsWithId(IDbConnection connection, Guid csGuid, IDbTransaction transaction = null)
        {
            try
            {
                using (IDbCommand dbCommand = CreateParamsWithIdCommand(connection, csGuid))
                {
                    if (transaction != null)
                    {
                        dbCommand.Transaction = transaction;
                    }
                    using (IDataReader reader = dbCommand.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            CacheEntry result = new CacheEntry();
                            // Column 0 has no DBNull check, so a NULL Id makes GetGuid throw, and
                            // the catch then returns null.
                            result.Id = reader.GetGuid(0);
                            // The remaining columns sit one position later than in ReadParams.
                            if (!reader.IsDBNull(1))
                            {
                                result.MimelioSettingsSecurityString = reader.GetString(1);
                            }
                            if (!reader.IsDBNull(2))
                            {
                                result.DbUserDataConnection = reader.GetString(2);
                            }
                            if (!reader.IsDBNull(3))
                            {
                                result.Detail = reader.GetString(3);
                            }

                            return result;
                        }
                        else
                        {
                            return null;
                        }
                    }
                }
            }
            catch (Exception exc)
            {
                log.Error(EFRSBClient_Resources.AsyncUpdateHttpQueryLogError, exc);
                return null;
            }
        }

        /// <summary>
        /// Создать объект команды для чтения параметров подключения
        /// </summary>
        /// <param name="connection">Соединение</param>
        /// <param name="csGuid">Ключ</param>
        /// <returns>Объект команды</returns>
        private IDbCommand CreateParamsCommand(IDbConnection connection, Guid csGuid)
        {
            // The command text is a query piece followed by a filter piece. The parameter name set
            // below must match the placeholder in that filter for csGuid to bind.
            StringBuilder sqlBuilder = new StringBuilder();
            sqlBuilder.Append(EFRSBModulDbQueries.GetMimelioWebServiceParams);
            sqlBuilder.Append(EFRSBModulDbQueries.ByCsGuid);
            // The command is returned undisposed; ReadParams owns it through its using block.
            IDbCommand dbCommand = connection.CreateCommand();
            dbCommand.CommandText = sqlBuilder.ToString();
            IDataParameter param = dbCommand.CreateParameter();
            param.ParameterName = EFRSBModulDbQueries.CsGuidParameter;
            param.DbType = DbType.Guid;
            param.Value = csGuid;
            // SourceColumn has no effect on ExecuteReader; it matters only when a data adapter
            // maps parameters to columns.
            param.SourceColumn = EFRSBModulResources.Guid;
            dbCommand.Parameters.Add(param);

            return dbCommand;
        }

        /// <summary>
        /// Создать объект команды для чтения параметров подключения вместе с их Id
        /// </summary>
        /// <param name="connection">Соединение</param>
        /// <param name="csGuid">Ключ</param>
        /// <returns>Объект команды</returns>
        private IDbCommand CreateParamsWithIdCommand(IDbConnection connection, Guid csGuid)
        {
            // Same shape as CreateParamsCommand, but the text is built from three pieces, with the
            // middle one from StringTable. The parameter name and source column also come from
            // StringTable, and the name must match the placeholder in the assembled text.
            StringBuilder sqlBuilder = new StringBuilder();
            sqlBuilder.Append(EFRSBModulDbQueries.GetMimelioWebServiceParams2);
            sqlBuilder.Append(StringTable.LocalText663());
            sqlBuilder.Append(EFRSBModulDbQueries.ByCsGuidSecondVar);
            IDbCommand dbCommand = connection.CreateCommand();
            dbCommand.CommandText = sqlBuilder.ToString();
            IDataParameter param = dbCommand.CreateParameter();
            param.ParameterName = StringTable.LocalText649();
            param.DbType = DbType.Guid;
            param.Value = csGuid;
            param.SourceColumn = StringTable.CachedString747();
            dbCommand.Parameters.Add(param);

            return dbCommand;
        }
    }
}
