/*
 * Reports usage statistics for a debtor to a data-mart service. A caller gives a debtor id, a
 * procedure id, or the debtor's INN, OGRN and SNILS directly, together with a section code. The
 * id-based overloads first look in two in-memory dictionaries; on a miss they read the identifiers
 * from the Deptor table, joining through ManagerProcedure for procedure ids, and cache what they
 * find. Every path ends in the string overload, which queues the HTTP send on the thread pool, so
 * callers neither wait for the network nor see its errors. RamsUrl is read when the first queued
 * send builds the client, while ContractNumber and Token are read on every send.
 */
using log4net;
using System;
using System.Collections.Generic;
using System.Data;
using System.Threading;

namespace Interop.Datamart
{
    /// <summary>
    /// Класс для отправки статистики на витрину данных 
    /// </summary>
    public class DMStatisticSender
    {
        readonly ILog _log = LogManager.GetLogger(typeof(DMStatisticSender));

        #region Singleton

        /// <summary>
        /// Created on the first read of Instance. The public constructor still allows separate
        /// instances, and each one has its own caches and its own data-mart client.
        /// </summary>
        static DMStatisticSender _instance;
        /// <summary>
        /// Возвращает объект отправки статистики
        /// </summary>
        public static DMStatisticSender Instance
        {
            get
            {
                if (_instance == null)
                    _instance = new DMStatisticSender();

                return _instance;
            }
        }

        public DMStatisticSender(){}

        #endregion

        /// <summary>
        /// Номер договора LORDATEC
        /// </summary>
        public String ContractNumber { private get; set; }

        /// <summary>
        /// Токен LORDATEC
        /// </summary>
        public String Token { private get; set; }

        /// <summary>
        /// Ссылка на витрину данных
        /// </summary>
        public String RamsUrl { private get; set; }

        /// <summary>
        /// Клиент витрины данных
        /// </summary>
        private valvinia.rams.Client _dmClient;

        /// <summary>
        /// Словарь уже считанных данных должников
        /// </summary>
        private Dictionary<Guid, DMStatisticSourceData> _dmSourceData = new Dictionary<Guid, DMStatisticSourceData>();

        /// <summary>
        /// Словарь уже считанных данных должников для процедур
        /// </summary>
        private Dictionary<Guid, DMStatisticSourceData> _dmSourceDataForProcedures = new Dictionary<Guid, DMStatisticSourceData>();

        /// <summary>
        /// Идентификатор процедуры
        /// </summary>
        public void SendStatisticByManprocId(IDbConnection conn, Guid manprocId, DMStatisticSections section, IDbTransaction tr = null)
        {
            DMStatisticSourceData dmSourceData = null;
            // Once a procedure id has been resolved it is served from this cache and never read
            // again, even if the debtor row changes later.
            if (_dmSourceDataForProcedures.ContainsKey(manprocId))
            {
                dmSourceData = _dmSourceDataForProcedures[manprocId];
            }
            else
            {
                // On a miss the join query runs. A null result, meaning no row or a logged
                // database error, is not cached, so the next call with the same id queries again.
                dmSourceData = this.ReadDebtorDataForProcedure(conn, manprocId, tr);
                if (dmSourceData != null)
                {
                    // Also stores the freshly read row in the debtor-id cache, overwriting any
                    // older entry. A later call by debtor id then sends the same identifiers.
                    if (_dmSourceData.ContainsKey(dmSourceData.DebtorId))
                    {
                        _dmSourceData[dmSourceData.DebtorId] = dmSourceData;
                    }
                    else
                    {
                        _dmSourceData.Add(dmSourceData.DebtorId, dmSourceData);
                    }

                    // The miss branch means this procedure id is not yet a key, so Add does not
                    // collide here.
                    _dmSourceDataForProcedures.Add(manprocId, dmSourceData);
                }
            }
           
            if (dmSourceData != null)
            {
                SendStatistic(dmSourceData.Inn, dmSourceData.Ogrn, dmSourceData.Snils, section);
            }
            else
            {
                // When the debtor cannot be resolved, the statistic is still sent with all three
                // identifiers empty. UsingProcedure then leaves the inn, ogrn and snils parameters
                // out of the URL.
                SendStatistic(String.Empty, String.Empty, String.Empty, section);
            }
        }

        /// <summary>
        /// Идентификатор должника
        /// </summary>
        public void SendStatistic(IDbConnection conn, Guid debtorId, DMStatisticSections section, IDbTransaction tr = null)
        {
            DMStatisticSourceData dmSourceData = null;
            if (_dmSourceData.ContainsKey(debtorId))
            {
                dmSourceData = _dmSourceData[debtorId];
            }
            else
            {
                // Reads by debtor id on a miss. As with procedures, a null result is not cached
                // and is retried on the next call.
                dmSourceData = this.ReadDebtorData(conn, debtorId, tr);
                if (dmSourceData != null)
                {
                    _dmSourceData.Add(debtorId, dmSourceData);
                }
            }

            if(dmSourceData != null)
            {
                SendStatistic(dmSourceData.Inn, dmSourceData.Ogrn, dmSourceData.Snils, section);
            }
            else
            {
                SendStatistic(String.Empty, String.Empty, String.Empty, section);
            }
        }

        /// <summary>
        /// ИНН, ОГРН, СНИЛС должника
        /// </summary>
        public void SendStatistic(string dInn, string dOgrn, string dSnils, DMStatisticSections section)
        {
            // The try covers only queueing the work item. Exceptions raised inside Send happen
            // later on a pool thread and are caught and logged there.
            try
            {
                ThreadPool.QueueUserWorkItem(
                    state =>
                    {
                        // The lambda captures the four arguments; the thread-pool state object is
                        // unused.
                        this.Send(dInn, dOgrn, dSnils, section);
                    }
                );
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при отправке статистики на витрину данных", ex);
            }
        }

        private void Send(string dInn, string dOgrn, string dSnils, DMStatisticSections section)
        {
            try
            {
                // The client is built from RamsUrl on the first send and reused after that.
                // Changing RamsUrl later only changes what the debug log shows.
                if (_dmClient == null)
                    _dmClient = new valvinia.rams.Client(RamsUrl);

                // The section is sent as its numeric enum value; for example, a member whose value
                // is 3 becomes "3".
                var msection = ((int)section).ToString();
                _log.DebugFormat("Отправка статистики на витрину, ИНН: \"{0}\", ОГРН: \"{1}\", СНИЛС: \"{2}\", Код раздела: \"{3}\", Ссылка на витрину: \"{4}\"",
                    dInn, dOgrn, dSnils, msection, RamsUrl);

                // Token is passed as the license token. No access_token is assigned to the client
                // here, so its access-token header hook is not installed.
                _dmClient.UsingProcedure(dInn, dOgrn, dSnils, this.ContractNumber, this.Token, msection);
                _log.Debug("Отправка статистики завершилась успешно");
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при отправке статистики на витрину данных", ex);
            }
        }

        /// <summary>
        /// Метод считывает информацию о должнике
        /// </summary>
        /// <param name="conn">Соединение с БД</param>
        /// <param name="debtorId">Идентификатор должника</param>
        /// <param name="tr">Транзакция</param>
        private DMStatisticSourceData ReadDebtorData(IDbConnection conn, Guid debtorId, IDbTransaction tr = null)
        {
            // Any exception, whether from the connection, the query or a column read, is logged
            // and turned into null. Callers treat null as an unknown debtor and send empty
            // identifiers.
            try
            {
                using (var cmd = GetDebtorDataSqlCommand(conn, debtorId))
                {
                    // Attaches the caller's transaction so the query runs inside it, for example
                    // to see rows the caller has not yet committed.
                    if (tr != null)
                    {
                        cmd.Transaction = tr;
                    }

                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        // Only the first row is used. Columns that are NULL keep the empty strings
                        // set by the DMStatisticSourceData constructor.
                        if (reader.Read())
                        {
                            DMStatisticSourceData result = new DMStatisticSourceData();

                            if (!reader.IsDBNull(0))
                                result.Inn = reader.GetString(0);

                            if (!reader.IsDBNull(1))
                                result.Ogrn = reader.GetString(1);

                            if (!reader.IsDBNull(2))
                                result.Snils = reader.GetString(2);

                            result.DebtorId = debtorId;

                            return result;
                        }

                        return null;
                    }
                }
            }
            catch(Exception ex)
            {
                _log.Error("Произошла ошибка получении данных должника по идентификатору должника.", ex);
                return null;
            }
        }

        /// <summary>
        /// Получает данные должника (ИНН, ОГРН, СНИЛС) по идентификатору процедуры
        /// </summary>
        private DMStatisticSourceData ReadDebtorDataForProcedure(IDbConnection conn, Guid manprocId, IDbTransaction tr = null)
        {
            try
            {
                using (var cmd = GetDebtorDataByManprockIdSqlCommand(conn, manprocId))
                {
                    if (tr != null)
                    {
                        cmd.Transaction = tr;
                    }

                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            DMStatisticSourceData result = new DMStatisticSourceData();
                            // Column 0 is the debtor id taken from the join and is read without a
                            // NULL check. The debtor-id cache in SendStatisticByManprocId is keyed
                            // by this value.
                            result.DebtorId = reader.GetGuid(0);

                            if (!reader.IsDBNull(1))
                                result.Inn = reader.GetString(1);

                            if (!reader.IsDBNull(2))
                                result.Ogrn = reader.GetString(2);

                            if (!reader.IsDBNull(3))
                                result.Snils = reader.GetString(3);

                            return result;
                        }
                        return null;
                    }
                }
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка получении данных должника по идентификатору процедуры.", ex);
                return null;
            }
        }

        /// <summary>
        /// Получает команду sql для получения информации о должнике по идентификатору должника
        /// </summary>
        private IDbCommand GetDebtorDataSqlCommand(IDbConnection conn, Guid debtorId)
        {
            var querySb = new System.Text.StringBuilder();
            querySb.Append("SELECT inn, ogrn, snils FROM Deptor ");
            querySb.Append("WHERE deptor_id = @deptor_id");

            var cmd = conn.CreateCommand();
            cmd.CommandText = querySb.ToString();

            var param = cmd.CreateParameter();
            param.ParameterName = "@deptor_id";
            param.DbType = DbType.Guid;
            param.Value = debtorId;
            // SourceColumn matters only to data adapters; this command is executed directly, so
            // the value comes from param.Value.
            param.SourceColumn = "deptor_id";
            cmd.Parameters.Add(param);

            return cmd;
        }

        /// <summary>
        /// Получает команду sql для получения информации о должнике по идентификатору процедуры
        /// </summary>
        private IDbCommand GetDebtorDataByManprockIdSqlCommand(IDbConnection conn, Guid manprocId)
        {
            var querySb = new System.Text.StringBuilder();
            // This is an inner join, so a procedure with no matching Deptor row returns no row,
            // and ReadDebtorDataForProcedure yields null.
            querySb.Append("SELECT D.deptor_id, D.inn, D.ogrn, D.snils FROM ManagerProcedure MP ");
            querySb.Append("INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id ");
            querySb.Append("WHERE MP.manproc_id = @manproc_id");

            var cmd = conn.CreateCommand();
            cmd.CommandText = querySb.ToString();

            var param = cmd.CreateParameter();
            param.ParameterName = "@manproc_id";
            param.DbType = DbType.Guid;
            param.Value = manprocId;
            param.SourceColumn = "manproc_id";
            cmd.Parameters.Add(param);

            return cmd;
        }

        /// <summary>
        /// Cached identifiers for one debtor. The constructor starts every string as empty, so
        /// unread or NULL columns reach the URL builder as empty and are skipped there.
        /// </summary>
        private class DMStatisticSourceData
        {
            /// <summary>
            /// Идентификатор должника
            /// </summary>
            public Guid DebtorId { get; set; }

            /// <summary>
            /// ИНН должника
            /// </summary>
            public string Inn { get; set; }

            /// <summary>
            /// ОГРН должника
            /// </summary>
            public string Ogrn { get; set; }

            /// <summary>
            /// СНИЛС должника
            /// </summary>
            public string Snils { get; set; }

            public DMStatisticSourceData()
            {
                this.Inn = String.Empty;
                this.Ogrn = String.Empty;
                this.Snils = String.Empty;
            }
        }
    }
}
