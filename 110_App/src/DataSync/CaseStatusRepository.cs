/*
 * Reads and writes case status rows held in a CaseStatusDataSet through UserLookupAdapter, and
 * pulls new status requests from AnalyticsClient into the database. Most loaders bind one or two
 * parameters to one of the adapter's commands and fill a fresh data set. The three writers each
 * open a ReadCommitted transaction, enlist the command they need, commit, and roll back on
 * failure. SyncStatusRequests and ImportStatuses fetch remote requests, drop those already stored,
 * map the rest with MapRequestToStatus, insert them, and then record the email as the current sync
 * key in a static field. The database methods rethrow failures as DataAccessException, keeping the
 * original as the inner exception.
 */
using System;
using System.Data;
using System.Linq;
using System.Runtime.InteropServices;
using log4net;
using AmaCore;
using Api;
using App.Data2;
using App.Data4;
using App.DocumentScanning;
using App.Resources;
using Contacts;
using OBVEVO.Analytics.Serialization;

namespace DataSync
{
    /// <summary>
    /// Доступ к данным по статусам запросов аналитики
    /// </summary>
    [ComVisible(true)]
    public class CaseStatusRepository
    {
        /// <summary>
        /// Holds the last email passed to SaveSyncResults or SetCurrentSyncKey. It is static, so
        /// one value is shared by every caller in the process, and it stays null until a sync or
        /// import first inserts rows.
        /// </summary>
        private static string currentSyncKey;
        /// <summary>
        /// Class logger, used only to note that a sync received no requests.
        /// </summary>
        private static ILog Log = LogManager.GetLogger(typeof(CaseStatusRepository));
        /// <summary>
        /// Separate logger from LogFactory, written to only by LoadStatusesByGuid.
        /// </summary>
        private static ILog WarningLog = LogFactory.GetLogger();

        public static CaseStatusDataSet LoadStatusesByGuid(Guid id)
        {
            // Each call logs this warning before any database work, so the warning appears even
            // when the query later fails.
            WarningLog.WarnFormat(StringTable.CallWarningFormat(), typeof(CaseStatusRepository).Name);
            try
            {
                UserLookupAdapter db = new UserLookupAdapter(ref DbConnectionManager.Connection);
                CaseStatusDataSet statuses = new CaseStatusDataSet();
                // The cast reads the SelectCommand member as declared on AdapterBase. If
                // UserLookupAdapter declares its own member of that name, this call bypasses it,
                // unlike LoadStatusesByKey.
                db.DataAdapter.SelectCommand = ((AdapterBase)db).SelectCommand;
                DbAdapterHelper.AddValueParameter(db.DataAdapter.SelectCommand, StringTable.StatusGuidParameter(), RecordHelper.ToDbValue(id));
                db.DataAdapter.Fill(statuses);
                return statuses;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.LoadStatusesByGuidError(), ex);
            }
        }

        /// <summary>
        /// A null connection falls back to the shared DbConnectionManager.Connection. The parameter
        /// is passed on by ref, so the adapter can reassign this local variable but not the
        /// caller's argument.
        /// </summary>
        public static CaseStatusDataSet LoadAllStatuses(IDbConnection connection = null)
        {
            if (connection == null)
                connection = DbConnectionManager.Connection;
            try
            {
                UserLookupAdapter db = new UserLookupAdapter(ref connection);
                CaseStatusDataSet statuses = new CaseStatusDataSet();
                // No parameter is bound, so the set holds every row SecondaryCommand returns.
                // SyncStatusRequests relies on this full set to see which codes already exist.
                db.DataAdapter.SelectCommand = db.SecondaryCommand;
                db.DataAdapter.Fill(statuses);
                return statuses;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.LoadAllStatusesError(), ex);
            }
        }

        /// <summary>
        /// Writes back only rows in the Modified state. Added and deleted rows in the set are
        /// ignored here; added rows go through InsertNewStatuses.
        /// </summary>
        public void SaveModifiedStatuses(CaseStatusDataSet statuses, IDbConnection connection = null)
        {
            UserLookupAdapter db = null;
            if (connection == null)
                connection = DbConnectionManager.Connection;
            try
            {
                db = new UserLookupAdapter(ref connection);
                // The update command is enlisted before Update runs, so every modified row commits
                // together and any failure rolls all of them back.
                db.Transaction = db.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                db.DataAdapter.UpdateCommand.Transaction = db.Transaction;
                // GetChanges returns null when no row is modified. The update is then skipped, but
                // the empty transaction is still committed.
                DataSet changes = statuses.GetChanges(DataRowState.Modified);
                if (changes != null)
                    db.DataAdapter.Update(changes);
                db.Transaction.Commit();
            }
            catch (Exception ex)
            {
                if (db != null)
                    db.Transaction.Rollback();
                throw new DataAccessException(StringTable.SaveStatusesError(), ex);
            }
        }

        /// <summary>
        /// Binds the id to DeleteCommand and executes it directly rather than through the
        /// DataAdapter. The affected-row count is not checked, so an id with no row commits without
        /// error.
        /// </summary>
        public void DeleteStatus(Guid id)
        {
            UserLookupAdapter db = null;
            try
            {
                db = new UserLookupAdapter(ref DbConnectionManager.Connection);
                db.Transaction = db.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                ((AdapterBase)db).DeleteCommand.Transaction = db.Transaction;
                DbAdapterHelper.AddValueParameter(((AdapterBase)db).DeleteCommand, StringTable.StatusIdParameter(), RecordHelper.ToDbValue(id));
                ((AdapterBase)db).DeleteCommand.ExecuteNonQuery();
                db.Transaction.Commit();
            }
            catch (Exception ex)
            {
                if (db != null)
                    db.Transaction.Rollback();
                throw new DataAccessException(StringTable.DeleteStatusError(), ex);
            }
        }

        public void InsertNewStatuses(CaseStatusDataSet statuses, IDbConnection connection = null)
        {
            if (connection == null)
                connection = DbConnectionManager.Connection;
            UserLookupAdapter db = null;
            try
            {
                db = new UserLookupAdapter(ref connection);
                db.Transaction = db.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                db.DataAdapter.InsertCommand.Transaction = db.Transaction;
                // Only rows in the Added state of the Statuses table are passed to UpdateTable.
                // The insert command is enlisted first, so the whole batch commits or rolls back
                // together.
                DbAdapterHelper.UpdateTable(db.DataAdapter, statuses.Statuses.GetChanges(DataRowState.Added));
                db.Transaction.Commit();
            }
            catch (Exception ex)
            {
                if (db != null)
                    db.Transaction.Rollback();
                throw new DataAccessException(StringTable.InsertStatusesError(), ex);
            }
        }

        /// <summary>
        /// Загрузка запросов, которых ещё нет в базе
        /// </summary>
        public static void SyncStatusRequests(Guid ownerId, string email)
        {
            // A null result or a null request list ends the sync with an info log and no database
            // access.
            StatusRequests requests = AnalyticsClient.GetClient().GetStatusRequestsTolerant(email, ConfigValues.AllStatuses);
            CaseStatusDataSet newStatuses = new CaseStatusDataSet();
            if (requests == null || requests.requests == null)
            {
                Log.Info(StringTable.NoStatusRequestsMessage());
                return;
            }

            // Existing rows are loaded once, up front. A code repeated within the remote list is
            // therefore not seen as stored, and each copy is fetched and added.
            CaseStatusDataSet existing = LoadAllStatuses(null);
            foreach (Request request in requests.requests)
            {
                // The match is by text: the stored integer code is turned into a string and
                // compared with the remote code. For example, stored 42 matches "42" but not
                // "042".
                if (existing.Statuses.LongCount(row => row.Code.ToString() == request.code) == 0L)
                {
                    // Fetches details for the single missing code. Only the first request in the
                    // answer is mapped.
                    StatusRequests found = AnalyticsClient.GetClient().UploadString(email, request.code);
                    // A result without a request list is skipped.
                    if (found != null && found.requests != null && found.requests.Count > 0)
                    {
                        Request foundRequest = found.requests[0];
                        StatusRow row = newStatuses.Statuses.NewStatusRow();
                        // MapRequestToStatus runs outside any try block. A non-numeric code makes
                        // int.Parse throw, which aborts the whole sync before anything is
                        // inserted.
                        MapRequestToStatus(email, row, foundRequest, ownerId);
                        newStatuses.Statuses.AddStatusRow(row);
                    }
                }
            }

            // The insert and the sync-key update happen only when at least one new row was built.
            // Otherwise the current sync key keeps its old value.
            if (newStatuses.Statuses.Count > 0)
            {
                CaseStatusRepository repository = new CaseStatusRepository();
                repository.InsertNewStatuses(newStatuses, null);
                SaveSyncResults(newStatuses, email);
            }
        }

        /// <summary>
        /// Fills every column of a new status row from a remote request, tags it with the owner and
        /// email, and gives it a fresh Guid. Mapping the same request twice therefore yields two
        /// rows with different ids.
        /// </summary>
        public static void MapRequestToStatus(string email, StatusRow row, Request request, Guid ownerId)
        {
            row.Access = Convert.ToInt32(request.access);
            // int.Parse throws FormatException for a non-numeric code, and OverflowException for
            // one outside the Int32 range, e.g. "3000000000".
            row.Code = int.Parse(request.code);
            row.DateStart = Convert.ToDateTime(request.date_start);
            row.Inn = request.inn;
            row.Name = request.name;
            row.Ogrn = request.ogrn;
            row.Status = Convert.ToInt32(request.status);
            row.Type = request.type;
            row.OwnerId = ownerId;
            row.Email = email;
            row.Id = Guid.NewGuid();
        }

        /// <summary>
        /// Импорт запросов текущего пользователя
        /// </summary>
        public static void ImportStatuses(Guid ownerId)
        {
            // The email comes from the client itself, whereas SyncStatusRequests takes it from the
            // caller.
            string email = AnalyticsClient.GetClient().GetUserEmail();
            StatusRequests requests = AnalyticsClient.GetClient().GetStatusRequests(email, ConfigValues.AllStatuses);
            CaseStatusDataSet newStatuses;
            // When the remote result or its list is null, the method returns quietly, without the
            // info log SyncStatusRequests writes.
            if (requests != null && requests.requests != null)
            {
                newStatuses = new CaseStatusDataSet();
                foreach (Request request in requests.requests)
                {
                    StatusRow row = newStatuses.Statuses.NewStatusRow();
                    // Existence is checked with one database query per request, through
                    // LoadStatusesByKey with the code. The check ignores rows already queued in
                    // newStatuses, so duplicate codes in one answer are all inserted.
                    if (LoadStatusesByKey(request.code).Statuses.Count <= 0)
                    {
                        MapRequestToStatus(email, row, request, ownerId);
                        newStatuses.Statuses.AddStatusRow(row);
                    }
                }

                CaseStatusRepository repository = new CaseStatusRepository();
                // As in SyncStatusRequests, nothing is written and the sync key is left untouched
                // when every request is already stored.
                if (newStatuses.Statuses.Count > 0)
                {
                    repository.InsertNewStatuses(newStatuses, null);
                    SaveSyncResults(newStatuses, email);
                }
            }
        }

        /// <summary>
        /// Stores the email as the current sync key through SetCurrentSyncKey.
        /// </summary>
        public static void SaveSyncResults(CaseStatusDataSet statuses, string email)
        {
            SetCurrentSyncKey(email);
        }

        public static string GetCurrentSyncKey()
        {
            return currentSyncKey;
        }

        /// <summary>
        /// Overwrites the shared key without any check, so null or an empty string is accepted.
        /// </summary>
        public static void SetCurrentSyncKey(string key)
        {
            currentSyncKey = key;
        }

        /// <summary>
        /// Binds the key to the adapter's SelectCommand without a cast, unlike LoadStatusesByGuid,
        /// and returns a possibly empty set. ImportStatuses treats an empty set as not yet stored.
        /// </summary>
        public static CaseStatusDataSet LoadStatusesByKey(string key)
        {
            try
            {
                UserLookupAdapter db = new UserLookupAdapter(ref DbConnectionManager.Connection);
                CaseStatusDataSet statuses = new CaseStatusDataSet();
                db.DataAdapter.SelectCommand = db.SelectCommand;
                DbAdapterHelper.AddValueParameter(db.DataAdapter.SelectCommand, StringTable.StatusKeyParameter(), RecordHelper.ToDbValue(key));
                db.DataAdapter.Fill(statuses);
                return statuses;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.LoadStatusesByKeyError(), ex);
            }
        }

        public static CaseStatusDataSet LoadStatusesByCode(int code)
        {
            try
            {
                UserLookupAdapter db = new UserLookupAdapter(ref DbConnectionManager.Connection);
                CaseStatusDataSet statuses = new CaseStatusDataSet();
                // The query run is the command the adapter exposes as InsertCommand, with the code
                // bound as its parameter.
                db.DataAdapter.SelectCommand = db.InsertCommand;
                DbAdapterHelper.AddValueParameter(db.DataAdapter.SelectCommand, StringTable.StatusCodeParameter(), RecordHelper.ToDbValue(code));
                db.DataAdapter.Fill(statuses);
                return statuses;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.LoadStatusesByCodeError(), ex);
            }
        }

        public static CaseStatusDataSet LoadStatusesByCodeAndKey(int code, string email)
        {
            try
            {
                UserLookupAdapter db = new UserLookupAdapter(ref DbConnectionManager.Connection);
                CaseStatusDataSet statuses = new CaseStatusDataSet();
                // Runs the command exposed as DeleteCommand, adding email before code. That order
                // matters if the provider binds parameters by position.
                db.DataAdapter.SelectCommand = db.DeleteCommand;
                DbAdapterHelper.AddValueParameter(db.DataAdapter.SelectCommand, StringTable.StatusEmailParameter(), RecordHelper.ToDbValue(email));
                DbAdapterHelper.AddValueParameter(db.DataAdapter.SelectCommand, StringTable.StatusCodeParameter(), RecordHelper.ToDbValue(code));
                db.DataAdapter.Fill(statuses);
                return statuses;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.LoadStatusesByCodeAndEmailError(), ex);
            }
        }

        /// <summary>
        /// As in LoadAllStatuses, a null connection falls back to the shared one. The email is
        /// bound to the command exposed as UpdateCommand.
        /// </summary>
        public static CaseStatusDataSet LoadStatusesByNumber(string email, IDbConnection connection = null)
        {
            try
            {
                if (connection == null)
                    connection = DbConnectionManager.Connection;
                UserLookupAdapter db = new UserLookupAdapter(ref connection);
                CaseStatusDataSet statuses = new CaseStatusDataSet();
                db.DataAdapter.SelectCommand = db.UpdateCommand;
                DbAdapterHelper.AddValueParameter(db.DataAdapter.SelectCommand, StringTable.StatusEmailParameter(), RecordHelper.ToDbValue(email));
                db.DataAdapter.Fill(statuses);
                return statuses;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.LoadStatusesByEmailError(), ex);
            }
        }

        public static CaseStatusDataSet LoadStatusesByPair(string inn, string email)
        {
            try
            {
                UserLookupAdapter db = new UserLookupAdapter(ref DbConnectionManager.Connection);
                CaseStatusDataSet statuses = new CaseStatusDataSet();
                // Binds INN and then email to SelectCommandByInnAndEmail, filling a fresh set on
                // the shared connection.
                db.DataAdapter.SelectCommand = db.SelectCommandByInnAndEmail;
                DbAdapterHelper.AddValueParameter(db.DataAdapter.SelectCommand, StringTable.StatusInnParameter(), RecordHelper.ToDbValue(inn));
                DbAdapterHelper.AddValueParameter(db.DataAdapter.SelectCommand, StringTable.StatusEmailParameter(), RecordHelper.ToDbValue(email));
                db.DataAdapter.Fill(statuses);
                return statuses;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.LoadStatusesByInnError(), ex);
            }
        }

        /// <summary>
        /// Same shape as LoadStatusesByPair, with OGRN in place of INN. The error message differs,
        /// so a failure shows which lookup was running.
        /// </summary>
        public static CaseStatusDataSet LoadStatusesByAlternatePair(string ogrn, string email)
        {
            try
            {
                UserLookupAdapter db = new UserLookupAdapter(ref DbConnectionManager.Connection);
                CaseStatusDataSet statuses = new CaseStatusDataSet();
                db.DataAdapter.SelectCommand = db.SelectCommandByOgrnAndEmail;
                DbAdapterHelper.AddValueParameter(db.DataAdapter.SelectCommand, StringTable.StatusOgrnParameter(), RecordHelper.ToDbValue(ogrn));
                DbAdapterHelper.AddValueParameter(db.DataAdapter.SelectCommand, StringTable.StatusEmailParameter(), RecordHelper.ToDbValue(email));
                db.DataAdapter.Fill(statuses);
                return statuses;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.LoadStatusesByOgrnError(), ex);
            }
        }
    }
}
