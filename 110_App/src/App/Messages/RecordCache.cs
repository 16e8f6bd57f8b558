/*
 * Wraps one CreditorClaim for editing: it keeps the current record, the id of its owning
 * procedure, an IErrorReporter and, when configured, a shared MS Access connection. Reads and
 * writes go through RecordStore or SentMessageRepository inside ExecuteWithConnection, which
 * either reuses the held Access connection or opens one from configuration and disposes it
 * afterwards. After a save, a processing dispatch or a review save, the class writes a log entry
 * through ControlPersonCache, but only on the first creation or when a serialized snapshot differs
 * from the last one seen. GetFreshRecord clears those snapshots, so each new blank record starts
 * its logging from scratch.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Security.Cryptography;
using System.Text;
using System.Windows.Forms;
using GARTARO.DBHelpers;
using App.Calendar2;
using App.Resources;
using log4net;
using Newtonsoft.Json;

namespace App.Messages
{
    /// <summary>
    /// Служебный класс, который отвечает за обработку одной сущности CreditorClaim
    /// </summary>
    public class RecordCache
    {
        /// <summary>
        /// Set only when the reporter supplies an MS Access connection. When set, every operation
        /// reuses it and this class never disposes it. When null, each operation opens and disposes
        /// its own connection.
        /// </summary>
        private IDbConnection _connectionMSAccess;

        private ILog Log = LogManager.GetLogger(typeof(RecordCache));

        /// <summary>
        /// Holds the record's ManProcId, not its Id, so GetSettings, WriteLog and the blank records
        /// built by SaveAndCreateNew are all keyed by the owning procedure.
        /// </summary>
        private Guid _recordId;
        private CreditorClaim _record;
        private IErrorReporter _reporter;
        /// <summary>
        /// Baselines for change logging: an MD5 of the last summary JSON, the JSON of the last
        /// logged review fields, and whether Created was already written. GetFreshRecord resets all
        /// three.
        /// </summary>
        private string _lastSummaryHash;
        private string _lastReviewState;
        private bool _creationLogged;

        internal Guid GetRecordId()
        {
            return _recordId;
        }

        internal void SetRecordId(Guid id)
        {
            _recordId = id;
        }

        public CreditorClaim GetRecord()
        {
            return _record;
        }

        private void SetRecord(CreditorClaim record)
        {
            _record = record;
        }

        /// <summary>
        /// Loads by record Id on a connection opened from configuration, which RecordStore disposes
        /// itself. If the store returns null, the constructor rejects it with
        /// ArgumentNullException.
        /// </summary>
        public static RecordCache Open(Guid id, IErrorReporter reporter)
        {
            return new RecordCache(RecordStore.LoadRecord(id), reporter);
        }

        public RecordCache(CreditorClaim record, IErrorReporter reporter) {
            if (record == null)
            {
                throw new ArgumentNullException(StringTable.localization44);
            }
            Init(record, reporter);
        }

        /// <summary>
        /// The id becomes the ManProcId of a new, unsaved record. Nothing is read from the store.
        /// </summary>
        public RecordCache(Guid id, IErrorReporter reporter)
        {
            var record = GetFreshRecord(id);
            Init(record, reporter);
        }

        /// <summary>
        /// The record and id are set before InitConnection, which may throw. The reporter must not
        /// be null, because Connection() is called on it.
        /// </summary>
        private void Init(CreditorClaim record, IErrorReporter reporter)
        {
            SetRecord(record);
            SetRecordId(record.ManProcId);
            _reporter = reporter;
            InitConnection(reporter.Connection());
        }

        #region public

        /// <summary>
        /// Reads by record Id but leaves the cached record and the logging baselines untouched.
        /// </summary>
        public CreditorClaim FetchRecord(Guid id)
        {
            CreditorClaim result = null;
            ExecuteWithConnection(dbConnection =>
            {
                result = RecordStore.LoadRecord(id, dbConnection);
            });
            return result;
        }

        public void SaveRecord(CreditorClaim record)
        {
            if (record == null)
                throw new ArgumentNullException(StringTable.localization63);

            // The store call runs first, so if it throws, the cached record and the logs stay as
            // they were.
            ExecuteWithConnection(dbConnection =>
            {
                RecordStore.SaveRecord(record, dbConnection);
            });
            SetRecord(record);
            // The first successful save through this instance writes Created, whether RecordStore
            // inserted or updated the row.
            LogCreation(record);
        }

        /// <summary>
        /// Метод сохраняет запись и возвращает новую незаполненную запись
        /// </summary>
        /// <param name="record"></param>
        /// <returns></returns>
        public CreditorClaim SaveAndCreateNew(CreditorClaim record)
        {
            if (record == null)
                throw new ArgumentNullException(StringTable.localization63);

            ExecuteWithConnection(dbConnection =>
            {
                RecordStore.SaveRecord(record, dbConnection);
            });
            SetRecord(record);
            LogCreation(record);
            // Returns a blank record for the same procedure. The cached record stays the one just
            // saved, while the reset baselines make the next save log Created again.
            return GetFreshRecord(GetRecordId());
        }

        public ProcedureSummary GetSettings()
        {
            ProcedureSummary result = null;
            ExecuteWithConnection(dbConnection =>
            {
                var repository = new SentMessageRepository(dbConnection);
                result = repository.GetManager(GetRecordId(), null);
            });
            return result;
        }

        public bool TrySaveRecord(CreditorClaim record, IWin32Window parentControl = null)
        {
            // A zero StatedClaimAmount is overwritten with ClaimSum on the caller's object before
            // processing, and the change remains even if TryProcess fails. Example: ClaimSum 1500
            // and StatedClaimAmount 0 gives 1500.
            if (record.StatedClaimAmount == decimal.Zero)
            {
                record.StatedClaimAmount = record.ClaimSum;
            }
            // The reporter does its own persistence, so no connection from this class is involved
            // here.
            bool saved = _reporter.TryProcess(record, parentControl);
            if (saved)
            {
                LogReviewChange(record);
            }
            return saved;
        }

        public MessageInfo2 ProcessRecord(CreditorClaim record, IWin32Window parentControl = null)
        {
            MessageInfo2 result = null;
            ExecuteWithConnection(dbConnection =>
            {
                result = _reporter.Dispatch(record, dbConnection, parentControl);
            });
            // Runs after the connection is released. A null result is ignored by LogSummaryChange.
            LogSummaryChange(result);
            return result;
        }

        public MessageInfo2 GetRecordSummary(Guid id)
        {
            MessageInfo2 result = null;
            ExecuteWithConnection(dbConnection =>
            {
                var repository = new SentMessageRepository(dbConnection);
                result = repository.GetDebtorDetails(id, null);
            });
            // Only the first fetch seeds the baseline. Later ProcessRecord results are logged only
            // if their hash differs. Json.NET serializes a null result as the text "null", so even
            // a missing summary becomes a baseline.
            if (string.IsNullOrEmpty(_lastSummaryHash))
            {
                _lastSummaryHash = GetHash(JsonConvert.SerializeObject(result));
            }
            return result;
        }

        public void ReportError(string message, Exception ex, IWin32Window parentControl = null)
        {
            _reporter.ReportError(message, ex, parentControl);
        }

        #endregion

        #region private

        private void LogCreation(CreditorClaim record)
        {
            // Logs once per fresh record. The flag stays set until GetFreshRecord clears it.
            if (record == null) return;

            if (!_creationLogged)
            {
                _creationLogged = true;
                WriteLog(DocumentCode.Created);
            }
        }

        private void LogSummaryChange(MessageInfo2 summary)
        {
            if (summary == null) return;

            // A summary with neither a PublicationDate nor a MessageNumber is not logged and does
            // not move the baseline.
            if (!summary.PublicationDate.HasValue && string.IsNullOrEmpty(summary.MessageNumber)) return;

            // Example: the baseline is h1 from GetRecordSummary; a dispatch returning identical
            // data hashes to h1 and logs nothing, while any changed field gives a new hash, which
            // is logged and stored.
            var hash = GetHash(JsonConvert.SerializeObject(summary));
            if (hash != _lastSummaryHash)
            {
                _lastSummaryHash = hash;
                WriteLog(DocumentCode.SummaryChanged);
            }
        }

        private void LogReviewChange(CreditorClaim record)
        {
            if (record == null) return;

            // ReviewSent is compared through its integer value, so a value of 0 never logs.
            if ((int)record.ReviewSent == 0) return;

            // Skips records that have no review date and a non-positive amount. Because
            // TrySaveRecord first copies ClaimSum into a zero amount, this usually filters only
            // records whose ClaimSum is also zero or negative.
            if (!record.DateReviewSent.HasValue && record.StatedClaimAmount <= decimal.Zero) return;

            // The snapshot is the JSON of four fields under table-defined keys, compared as a
            // whole. Re-saving unchanged values logs nothing, while a new amount or date logs
            // ReviewChanged once.
            var state = JsonConvert.SerializeObject(new Dictionary<string, object>
            {
                { StringTable.localization64, record.Id },
                { StringTable.localization65, record.ReviewSent },
                { StringTable.localization66, record.DateReviewSent },
                { StringTable.localization67, record.StatedClaimAmount }
            });
            if (_lastReviewState != state)
            {
                _lastReviewState = state;
                WriteLog(DocumentCode.ReviewChanged);
            }
        }

        private void WriteLog(DocumentCode code)
        {
            // Passes the held Access connection, which is null when none was configured, together
            // with the procedure id.
            ControlPersonCache.Instance().ProcessById(
                _connectionMSAccess
                , GetRecordId()
                , code
                , null);
        }

        private string GetHash(string value)
        {
            // Null or empty input yields null rather than a hash.
            if (string.IsNullOrEmpty(value)) return null;

            using (MD5 md5 = MD5.Create())
            {
                byte[] bytes = Encoding.UTF8.GetBytes(value);
                byte[] hash = md5.ComputeHash(bytes);
                StringBuilder builder = new StringBuilder();
                for (int i = 0; i < hash.Length; i++)
                {
                    // Each byte is formatted with the table's format string and appended in order.
                    // The result is only compared for equality, never decoded.
                    builder.Append(hash[i].ToString(StringTable.localization68));
                }
                return builder.ToString();
            }
        }

        #endregion

        #region helpers

        private CreditorClaim GetFreshRecord(
            Guid id
            )
        {
            // Clearing the baselines here makes the next summary, review and save of the new
            // record log as first occurrences.
            this._lastSummaryHash = null;
            this._lastReviewState = null;
            this._creationLogged = false;
            // The new Guid Id means RecordStore.SaveRecord will find no existing row and insert
            // it. ReceiptDate is today's local date without a time part.
            return new CreditorClaim
            {
                Id = Guid.NewGuid(),
                ManProcId = id,
                ReasonDocName = StringTable.localization69,
                ReceiptDate = DateTime.Now.Date,
                CreditorIsOrganization = true
            };
        }

        private void InitConnection(IDbConnection connection)
        {
            // A non-Access connection from the reporter is not kept, so later operations open
            // their own connection from configuration.
            if (connection != null && DBCommandsHelper.IsMSAccess(connection))
            {
                _connectionMSAccess = connection;
                return;
            }
            // With MS Access configured, a missing reporter connection is rejected up front with
            // ArgumentNullException.
            if (connection == null
                && DbConnectionUtils.GetConnectionTypeByConfig()
                == DbConnectionUtils.ConnectionType.MS_ACCESS)
                throw new ArgumentNullException(StringTable.localization46);
        }

        private void ExecuteWithConnection(Action<IDbConnection> action)
        {
            IDbConnection dbConnection = null;
            try
            {
                // A held connection that is not Open causes an InvalidOperationException before
                // the action runs.
                dbConnection = GetAndValidateConnection(_connectionMSAccess, null);
                action.Invoke(dbConnection);
            }
            finally
            {
                // Disposes only a connection opened here. The held Access connection stays open
                // for the instance's lifetime.
                if (_connectionMSAccess == null && dbConnection != null) dbConnection.Dispose();
            }
        }

        /// <summary>
        /// In this class the transaction argument is always null, so the connection is either the
        /// one passed in or a new one opened from configuration.
        /// </summary>
        private IDbConnection GetAndValidateConnection(IDbConnection connection, IDbTransaction transaction)
        {
            IDbConnection dbconn = null;

            if (connection == null
                && transaction != null
                && transaction.Connection != null
                )
                connection = transaction.Connection;

            if (connection != null
                && connection.State != ConnectionState.Open
                )
                throw new InvalidOperationException(
                    StringTable.localization43);

            if (connection != null)
                dbconn = connection;
            else
                dbconn = DbConnectionUtils.GetAndOpenConnectionByConfig();

            return dbconn;
        }

        #endregion
    }
}
