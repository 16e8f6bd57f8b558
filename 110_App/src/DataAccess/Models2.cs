/*
 * Reads, writes and generates notification rows in CreditorRegistry.J sets, and feeds news items
 * and remote case statuses into the same tables. The write methods open a ReadCommitted
 * transaction on a NotificationAdapter, enlist the commands they run, commit, and on failure roll
 * back and rethrow as DataAccessException. The Create*Reminders methods work out a date window
 * from nowDate (today unless one is passed) and load procedures, meetings or actions that fall in
 * it. They skip those that already have a matching notification and insert the rest through
 * InsertNotifications. State shared across calls is the static working-day Calendar, the
 * accumulated LoadedNews list and the NewsUpdated event.
 */
namespace DataAccess
{
    using Api;
    using AmaCore;
    using App.Core2;
    using App.Data;
    using App.Data2;
    using App.Data4;
    using App.Quarters;
    using App.Resources;
    using AppointmentSync;
    using Contacts;
    using CreditorRegistry;
    using DataSync;
    using Microsoft.VisualBasic.CompilerServices;
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;
    using System.Runtime.InteropServices;
    using System.Text;
    using System.Threading;
    using System.Web;
    using System.Web.Script.Serialization;

    /// <summary>
    /// All members are static. The ComVisible attribute exposes the public class to COM as well, so
    /// changing public signatures can affect callers outside .NET code.
    /// </summary>
    [ComVisible(true)]
    public class Models2
    {
        /// <summary>
        /// One logger shared by all methods; PollBankruptcyServer and UpdateNews log progress at
        /// Info and Debug level, and CreateActionReminders logs its swallowed failures here.
        /// </summary>
        private static log4net.ILog Log = log4net.LogManager.GetLogger(typeof(Models2));
        /// <summary>
        /// Working-day calendar built once, when the type is first used, from the configured active
        /// folder. Most callers treat a DateTime.MinValue result from AddDays2 or SubtractDays as
        /// no answer and fall back to plain calendar arithmetic.
        /// </summary>
        private static PeriodCalendar Calendar = new PeriodCalendar(AppConfig.k().ActiveFolder());
        /// <summary>
        /// News rows gathered by SaveNews across every UpdateNews call for the life of the process.
        /// The whole list, not just the latest batch, is handed to NewsUpdated subscribers.
        /// </summary>
        private static List<CreditorRegistry.e.eqz> LoadedNews = new List<CreditorRegistry.e.eqz>();

        /// <summary>
        /// Raised by UpdateNews only after a fetch returned at least one item and those items were
        /// saved.
        /// </summary>
        public static event NewsUpdatedHandler NewsUpdated;

        /// <summary>
        /// Starts a notification row from the table's H factory and stamps A with a fresh Guid and
        /// B with the current local time. AddAssemblyNotifications and AddActionNotifications later
        /// compare B's date with a given day to find notifications created that day, so B must stay
        /// the creation time.
        /// </summary>
        public static CreditorRegistry.J.esj NewNotificationRow(CreditorRegistry.J notifications)
        {
            CreditorRegistry.J.esj row = notifications.A.H();
            row.A = Guid.NewGuid();
            row.B = DateTime.Now;
            return row;
        }

        /// <summary>
        /// Writes only the rows of notifications.A whose state is Added, inside one ReadCommitted
        /// transaction. Modified or deleted rows are ignored here, which is why only the
        /// InsertCommand is enlisted. When nothing was added, GetChanges returns null, the update
        /// is skipped and the empty transaction is still committed. On success it returns a fixed
        /// Guid, not a key of any inserted row.
        /// </summary>
        public static Guid InsertNotifications(CreditorRegistry.J notifications, IDbConnection connection)
        {
            NotificationAdapter adapter = null;
            DataTable added;
            try
            {
                adapter = new NotificationAdapter(ref connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                // The insert command has to be enlisted explicitly; ADO.NET providers refuse to
                // run a command on a connection with a pending transaction unless the command's
                // Transaction is set to it.
                adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
                // GetChanges returns a copy, so the rows in notifications keep their Added state
                // after the insert; passing the same set here twice would send them again.
                added = notifications.A.GetChanges(DataRowState.Added);
                if (added != null)
                {
                    DbAdapterHelper.UpdateTable(adapter.DataAdapter, added);
                }
                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                // Rollback only when a transaction was actually begun; a failure in the adapter
                // constructor or in BeginTransaction leaves nothing to roll back.
                if (adapter != null && adapter.Transaction != null)
                {
                    adapter.Transaction.Rollback();
                }
                // The original exception is kept as the inner exception, so callers catch
                // DataAccessException but can still reach the provider error.
                throw new DataAccessException(StringTable.adp(), ex);
            }
            return new Guid("00000000-0000-0000-0000-000000000000");
        }

        /// <summary>
        /// Sends every pending change in notifications, inserts, updates and deletes alike, through
        /// DataAdapter.Update in one transaction. CreateDeadlineReminder and
        /// CreateOptimizationReminder use it to persist rows they edited. A null connection falls
        /// back to DbConnectionManager.Connection.
        /// </summary>
        public static Guid SaveNotifications(CreditorRegistry.J notifications, IDbConnection connection = null)
        {
            NotificationAdapter adapter = null;
            IDbConnection activeConnection;
            try
            {
                activeConnection = connection ?? DbConnectionManager.Connection;
                adapter = new NotificationAdapter(ref activeConnection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                // All three commands are enlisted because Update picks the command by each row's
                // state; one left outside the transaction would fail on a connection with a
                // pending transaction.
                adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                adapter.DataAdapter.DeleteCommand.Transaction = adapter.Transaction;
                adapter.DataAdapter.Update(notifications);
                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                if (adapter != null && adapter.Transaction != null)
                {
                    adapter.Transaction.Rollback();
                }
                throw new DataAccessException(StringTable.adQ(), ex);
            }
            return new Guid("00000000-0000-0000-0000-000000000000");
        }

        /// <summary>
        /// Removes one user's notifications through the adapter's DeleteCommand, with a cutoff of
        /// today minus one calendar month, in a transaction of its own. Both values are assigned by
        /// late binding: the property named by the StringTable text is set on a parameter already
        /// present in the command, looked up by name. The command must therefore already carry both
        /// parameters.
        /// </summary>
        public static void DeleteOutdatedNotifications(Guid userId, IDbConnection connection)
        {
            NotificationAdapter adapter = null;
            try
            {
                adapter = new NotificationAdapter(ref connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                ((AdapterBase)adapter).DeleteCommand.Transaction = adapter.Transaction;
                // LateSetComplex sets the named member on the parameter object at run time; the
                // user id goes through RecordHelper.ToDbValue first, as in the other methods.
                NewLateBinding.LateSetComplex(((AdapterBase)adapter).DeleteCommand.Parameters[StringTable.adq()], null, StringTable.ua(), new object[] { RecordHelper.ToDbValue(userId) }, null, null, false, true);
                // The cutoff is the date part of now moved back one month. AddMonths clamps the
                // day, so day 31 of month 3 becomes the last day of month 2.
                NewLateBinding.LateSetComplex(((AdapterBase)adapter).DeleteCommand.Parameters[StringTable.adR()], null, StringTable.ua(), new object[] { DateTime.Now.Date.AddMonths(-1) }, null, null, false, true);
                ((AdapterBase)adapter).DeleteCommand.ExecuteNonQuery();
                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                if (adapter != null && adapter.Transaction != null)
                {
                    adapter.Transaction.Rollback();
                }
                throw new DataAccessException(StringTable.adr(), ex);
            }
        }

        /// <summary>
        /// Runs SetDeletedByUserIdCommand with the user id as its one added parameter. Unlike the
        /// other writers it opens no transaction, so there is nothing to roll back; a failure is
        /// only wrapped in DataAccessException.
        /// </summary>
        public static void MarkDeletedByUser(Guid userId, IDbConnection connection)
        {
            try
            {
                NotificationAdapter adapter = new NotificationAdapter(ref connection);
                DbAdapterHelper.AddValueParameter(adapter.SetDeletedByUserIdCommand, StringTable.CachedString754(), userId);
                adapter.SetDeletedByUserIdCommand.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.adS(), ex);
            }
        }

        /// <summary>
        /// Deletes one notification by key through the adapter's DeleteCommand, inside its own
        /// ReadCommitted transaction, with rollback and wrapping on failure.
        /// </summary>
        public static void DeleteByKey(Guid key, IDbConnection connection)
        {
            NotificationAdapter adapter = null;
            try
            {
                adapter = new NotificationAdapter(ref connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.DeleteCommand.Transaction = adapter.Transaction;
                // The key is added as a value parameter after conversion by
                // RecordHelper.ToDbValue; the command's text must already refer to a parameter of
                // this name.
                DbAdapterHelper.AddValueParameter(adapter.DeleteCommand, StringTable.Xb(), RecordHelper.ToDbValue(key));
                adapter.DeleteCommand.ExecuteNonQuery();
                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                if (adapter != null && adapter.Transaction != null)
                {
                    adapter.Transaction.Rollback();
                }
                throw new DataAccessException(StringTable.ads(), ex);
            }
        }

        /// <summary>
        /// Runs the adapter's WriteCommand once for one user, inside its own ReadCommitted
        /// transaction, rolling back and rewrapping on failure.
        /// </summary>
        public static void ExecuteWriteCommand(Guid userId, IDbConnection connection)
        {
            NotificationAdapter adapter = null;
            try
            {
                adapter = new NotificationAdapter(ref connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.WriteCommand.Transaction = adapter.Transaction;
                DbAdapterHelper.AddValueParameter(adapter.WriteCommand, StringTable.CachedString754(), RecordHelper.ToDbValue(userId));
                adapter.WriteCommand.ExecuteNonQuery();
                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                if (adapter != null && adapter.Transaction != null)
                {
                    adapter.Transaction.Rollback();
                }
                throw new DataAccessException(StringTable.adT(), ex);
            }
        }

        /// <summary>
        /// Loads one user's notifications into a fresh set. The adapter's SecondaryCommand becomes
        /// the select command, a StringTable clause is appended to its text, and the user id is
        /// bound as its parameter before Fill.
        /// </summary>
        public static CreditorRegistry.J LoadNotifications(Guid userId, IDbConnection connection)
        {
            try
            {
                NotificationAdapter adapter = new NotificationAdapter(ref connection);
                CreditorRegistry.J result = new CreditorRegistry.J();
                adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
                IDbCommand command = adapter.DataAdapter.SelectCommand;
                // Appending changes the text of the command object held by the adapter, so it must
                // happen before Fill and only once for a given adapter, or the clause would appear
                // twice.
                command.CommandText = command.CommandText + StringTable.adt();
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.CachedString754(), RecordHelper.ToDbValue(userId));
                adapter.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.adU(), ex);
            }
        }

        /// <summary>
        /// Filters by approval state, kind and user: a StringTable clause is appended to the
        /// adapter's SelectCommand and the three values are bound. Many Create*Reminders methods
        /// and BuildExclusionFilter call it to find notifications that already exist before adding
        /// more.
        /// </summary>
        public static CreditorRegistry.J LoadNotifications(RecordHelper.ApprovalState state, RecordHelper.eyr kind, Guid userId, IDbConnection connection)
        {
            try
            {
                NotificationAdapter adapter = new NotificationAdapter(ref connection);
                CreditorRegistry.J result = new CreditorRegistry.J();
                adapter.DataAdapter.SelectCommand = adapter.SelectCommand;
                IDbCommand command = adapter.DataAdapter.SelectCommand;
                command.CommandText = command.CommandText + StringTable.adu();
                // With an OleDb connection, parameters bind by position, not by name, so these
                // three additions must stay in the order the command text uses them.
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.abD(), RecordHelper.ToDbValue(state));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.adV(), RecordHelper.ToDbValue(kind));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.CachedString754(), RecordHelper.ToDbValue(userId));
                adapter.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.adU(), ex);
            }
        }

        /// <summary>
        /// Same three filters as the overload above plus a fourth parameter carrying today's date.
        /// AddAssemblyNotifications, AddActionNotifications and CreateOptimizationReminder use its
        /// result to decide whether a notification from today is already there.
        /// </summary>
        public static CreditorRegistry.J LoadCurrentNotifications(RecordHelper.ApprovalState state, RecordHelper.eyr kind, Guid userId, IDbConnection connection)
        {
            try
            {
                NotificationAdapter adapter = new NotificationAdapter(ref connection);
                CreditorRegistry.J result = new CreditorRegistry.J();
                // Here the adapter's InsertCommand is the command run as the select, with no
                // clause appended; its text must take the four parameters added below.
                adapter.DataAdapter.SelectCommand = adapter.InsertCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.abD(), RecordHelper.ToDbValue(state));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.adV(), RecordHelper.ToDbValue(kind));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.CachedString754(), RecordHelper.ToDbValue(userId));
                // ToShortDateString formats with the current culture, so the command receives the
                // date as text in that culture's short form.
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.adv(), DateTime.Now.ToShortDateString());
                adapter.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.adU(), ex);
            }
        }

        /// <summary>
        /// Deletes the given rows with one statement built as text: a StringTable opening, then
        /// each row's A Guid wrapped in a provider-specific template, joined by a separator, then a
        /// closing text. The ids are written into the statement rather than bound as parameters. It
        /// runs without a transaction on the adapter's connection.
        /// </summary>
        public static void DeleteNotifications(CreditorRegistry.J.esj[] rows, IDbConnection connection)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append(StringTable.adW());
            int last = rows.Count() - 1;
            for (int index = 0; index <= last; index++)
            {
                Guid id = rows[index].A;
                string value = id.ToString();
                if (DbConnectionManager.GetConnectionKind(connection) == DbConnectionManager.ConnectionKind.OleDb)
                {
                    // OleDb connections get one Guid template, every other provider the other; the
                    // provider kind is asked again for each row.
                    value = string.Format(StringTable.CachedString740(), value);
                }
                else
                {
                    value = string.Format(StringTable.CachedString739(), value);
                }
                sql.Append(value);
                // The separator goes between ids only: three rows give id0, separator, id1,
                // separator, id2.
                if (index < rows.Count() - 1)
                {
                    sql.Append(StringTable.LocalText487());
                }
            }
            sql.Append(StringTable.aB());
            try
            {
                NotificationAdapter adapter = new NotificationAdapter(ref connection);
                IDbCommand command = connection.CreateCommand();
                command.CommandText = sql.ToString();
                // The command is created from the passed connection but reassigned to
                // adapter.Connection, the connection the adapter holds after its constructor took
                // it by reference.
                command.Connection = adapter.Connection;
                command.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.adS(), ex);
            }
        }

        /// <summary>
        /// Synchronises case statuses with the remote analytics service, only while
        /// check.GetIsEnabled() returns false. Each remote request is matched to a local status by
        /// numeric code. Unknown codes become new status rows, known rows whose c is 2 get a
        /// message fetched and processed, and other known rows are only logged. changed is invoked
        /// after each processed message and once more after new statuses are stored.
        /// </summary>
        public static void PollBankruptcyServer(string sessionKey, EventHandler changed, IRequirementCheck check, Guid ownerId, IDbConnection connection)
        {
            Log.InfoFormat(StringTable.adw(), new object[0]);
            // The same check runs again before each request below; turning it on mid-loop returns
            // at once, before new statuses gathered so far are inserted.
            if (!check.GetIsEnabled())
            {
                OBVEVO.Analytics.Serialization.StatusRequests response = AnalyticsClient.GetClient().GetStatusRequests(sessionKey, ConfigValues.b);
                // A null response or a null request list ends the poll after an Info log, with no
                // local changes.
                if (response == null)
                {
                    Log.Info(StringTable.adX());
                    return;
                }
                if (response.requests == null)
                {
                    Log.Info(StringTable.adx());
                    return;
                }
                string serverKey = response.id;
                // An empty server id is only logged; processing continues and the same value is
                // passed to SendMessage below.
                if (string.IsNullOrEmpty(serverKey))
                {
                    Log.InfoFormat(StringTable.adY(), serverKey);
                }
                Log.InfoFormat(StringTable.ady(), serverKey);
                // Loaded once before the loop. ProcessStatusResponse edits rows of this same set
                // and saves it, so later iterations see those edits.
                DataSync.s statuses = CaseStatusRepository.LoadAllStatuses(connection);
                DataSync.s newStatuses = new DataSync.s();
                int addedCount = 0;
                foreach (OBVEVO.Analytics.Serialization.Request request in response.requests)
                {
                    if (check.GetIsEnabled())
                    {
                        return;
                    }
                    DataSync.s.elx existing = statuses.A.FirstOrDefault(m => m.F == Conversions.ToDouble(request.code));
                    if (existing == null)
                    {
                        // New rows come from newStatuses, not statuses, so they are gathered
                        // separately and inserted in one batch after the loop; the lookup above
                        // reads only the loaded set, not rows added here.
                        DataSync.s.elx status = newStatuses.A.I();
                        CaseStatusRepository.MapRequestToStatus(sessionKey, status, request, ownerId);
                        newStatuses.A.A(status);
                        Log.DebugFormat(StringTable.adZ(), new object[] { status.B, request.name, status.c, status.a, status.C, status.b });
                        addedCount++;
                    }
                    else if (existing.c != 2)
                    {
                        // Known statuses whose c is anything but 2 are left untouched; only their
                        // fields are logged at debug level.
                        Log.DebugFormat(StringTable.adz(), new object[] { existing.B, request.name, existing.c, existing.a, existing.C, existing.b });
                    }
                    else
                    {
                        // Pauses one second before each message request, so the poll takes at
                        // least one second per status whose c is 2.
                        Thread.Sleep(1000);
                        Log.DebugFormat(StringTable.aEA(), request.type, request.name);
                        Log.DebugFormat(StringTable.aEa(), request.code, serverKey, request.type);
                        // A null reply or a reply whose status is false is logged and the loop
                        // moves on; only a successful reply reaches ProcessStatusResponse.
                        OBVEVO.Analytics.Serialization.SimpleRequest<OBVEVO.Analytics.Serialization.Message> reply = AnalyticsClient.GetClient().SendMessage(request.code, serverKey, request.type, StringTable.LY());
                        if (reply == null)
                        {
                            Log.InfoFormat(StringTable.aEB(), new object[0]);
                        }
                        else if (!reply.status)
                        {
                            Log.InfoFormat(StringTable.aEb(), new object[0]);
                        }
                        else if (existing != null)
                        {
                            // The message is passed by reference, so the processing may replace
                            // the text held in reply.data.
                            ProcessStatusResponse(existing, ref reply.data.message, statuses, connection);
                            changed(null, null);
                        }
                    }
                }
                // Insertion, the count log and SaveSyncResults run only when the new-status table
                // has rows; changes to known rows were already saved per message inside
                // ProcessStatusResponse.
                if (newStatuses.A.g > 0)
                {
                    CaseStatusRepository repository = new CaseStatusRepository();
                    repository.InsertNewStatuses(newStatuses, connection);
                    Log.InfoFormat(StringTable.aEC(), addedCount);
                    CaseStatusRepository.SaveSyncResults(newStatuses, sessionKey);
                    changed(null, null);
                }
                Log.InfoFormat(StringTable.aEc(), new object[0]);
            }
        }

        /// <summary>
        /// Turns one remote message into a stored report, an updated status and a notification
        /// addressed, through D, to status.f. The status is saved before the notification is
        /// inserted, each in a separate write, so a failure in the insert leaves the status and
        /// report saved.
        /// </summary>
        private static void ProcessStatusResponse(DataSync.s.elx status, ref string message, DataSync.s statuses, IDbConnection connection)
        {
            // A status with c equal to 2, the only case PollBankruptcyServer sends, is switched to
            // 1 and d set to now; this also selects the formatted text below.
            if (status.c == 2)
            {
                status.c = 1;
                status.d = DateTime.Now;
            }
            CreditorRegistry.J notifications = new CreditorRegistry.J();
            CreditorRegistry.J.esj notification = NewNotificationRow(notifications);
            notification.a = 4;
            notification.b = status.A;
            notification.e = DateTime.Now;
            notification.C = null;
            notification.D = status.f;
            notification.c = false;
            notification.F = 2;
            // Because c was set to 1 just above when it was 2, that path gets the text with the
            // report category description and status.e; the MS text is used only for a status
            // arriving with another value.
            if (status.c == 1)
            {
                notification.d = string.Format(StringTable.aED(), EnumTitles.GetDescriptionByName(status.B, typeof(ReportCategory)), status.e);
            }
            else
            {
                notification.d = StringTable.MS();
            }
            notifications.A.A(notification);
            Log.DebugFormat(StringTable.aEd(), notification.d);
            string title = string.Empty;
            // Title, registry text and code stay empty strings unless the matching check o(), h()
            // or p() returns false; the code is F written in decimal.
            if (!status.o())
            {
                title = status.e;
            }
            string registryText = string.Empty;
            if (!status.h())
            {
                registryText = status.a;
            }
            string code = string.Empty;
            if (!status.p())
            {
                int codeValue = status.F;
                code = codeValue.ToString();
            }
            int number = status.E;
            // The number passes through ToString and Conversions.ToInteger back to an int; the
            // message is HTML-decoded before storage, and status.d is passed as text in the
            // current culture. The result is kept in G.
            status.G = ReportStorage.SaveReport(title, Conversions.ToInteger(number.ToString()), EnumTitles.GetDescriptionByName(status.B, typeof(RegistryKind)), ScriptBrowser.HtmlDecodeText(message), registryText, code, status.B, status.d.ToString());
            CaseStatusRepository repository = new CaseStatusRepository();
            // Saves the whole statuses set, not just this row, so edits made to other rows earlier
            // in the same poll are written here too.
            repository.SaveModifiedStatuses(statuses, connection);
            Log.DebugFormat(StringTable.aEE(), notification.A);
            // The notification goes in through InsertNotifications, its own transaction, after the
            // status save has committed.
            InsertNotifications(notifications, connection);
        }

        /// <summary>
        /// Fetches news for a manager and stores it: after a connection check it builds the request
        /// parameters, initialises the news client, fetches, and when anything arrives saves news
        /// rows with per-user notifications and raises NewsUpdated. Any failure, including a failed
        /// connection check, is rethrown as a plain Exception holding only a formatted message; the
        /// original is not attached as inner exception.
        /// </summary>
        public static void UpdateNews(Guid managerId, string key, IDbConnection connection)
        {
            Log.DebugFormat(StringTable.aEe(), managerId);
            try
            {
                // The check must pass before any parameters are built; a failed check throws, and
                // that exception is caught and rewrapped below like any other.
                if (!AppConfig.CheckConnection(StringTable.ao()))
                {
                    throw new Exception(StringTable.aEF());
                }
                InitializeNewsClient(BuildNewsParameters(key, managerId, connection));
                IList news = FetchNews();
                Log.DebugFormat(StringTable.aEf(), news.Count);
                if (news.Count > 0)
                {
                    SaveNews(news, connection);
                    // Copying the event to a local first means a subscriber removed between the
                    // null check and the call cannot cause a null invocation.
                    NewsUpdatedHandler handler = NewsUpdated;
                    if (handler != null)
                    {
                        handler(LoadedNews);
                    }
                }
            }
            catch (Exception ex)
            {
                // Only ex.Message survives, formatted into a StringTable template; the stack and
                // type of the original error are lost to the caller.
                throw new Exception(string.Format(StringTable.aEG(), ex.Message));
            }
        }

        /// <summary>
        /// Wraps the parameters in an ApiRequest, logs the target and every parameter name and
        /// value at debug level, then hands the request to NewsClient.Initialize. FetchNews relies
        /// on this having run first, as UpdateNews does.
        /// </summary>
        private static void InitializeNewsClient(IList parameters)
        {
            ApiRequest request = new ApiRequest(StringTable.aEg(), StringTable.ao(), StringTable.ao(), parameters);
            Log.DebugFormat(StringTable.aEH(), StringTable.aEg());
            foreach (QueryParameter parameter in parameters)
            {
                Log.DebugFormat(StringTable.aEh(), parameter.Name, parameter.Value);
            }
            // NewsClient keeps the request; later GetInstance calls in FetchNews use what was
            // initialised here.
            NewsClient.Initialize(request);
        }

        /// <summary>
        /// Builds five query parameters: the full program version, the given key, the
        /// AutoSaveInterval setting, the URL-encoded machine name and a hash tied to the manager.
        /// The hash is the lower-case hex MD5 of UTF-8 text formed from three columns of the
        /// manager's first row, so those values are not sent as plain text.
        /// </summary>
        private static IList BuildNewsParameters(string key, Guid managerId, IDbConnection connection)
        {
            ArrayList parameters = new ArrayList();
            parameters.Add(new QueryParameter(StringTable.aEI(), AppConfig.k().FullVersion));
            parameters.Add(new QueryParameter(StringTable.aEi(), key));
            parameters.Add(new QueryParameter(StringTable.aEJ(), AppConfig.k().AutoSaveInterval.ToString()));
            // The machine name is URL-encoded here, before the request is built, so characters
            // outside the URL-safe set reach the service escaped.
            parameters.Add(new QueryParameter(StringTable.aEj(), HttpUtility.UrlEncode(Environment.MachineName)));
            // At least one manager row for managerId is required; indexing the empty Managers
            // table throws, and UpdateNews turns that into its wrapped exception.
            ManagerDataSet.ManagerRow manager = DebtorRepository2.A(managerId, connection).Managers[0];
            string identity = string.Format(StringTable.CachedString710(), manager.Column03, manager.Column02, manager.Column04);
            // Md5HexLower gets the UTF-8 bytes of the formatted text; the same three column values
            // always give the same hash.
            string hash = CommonHelpers.Md5HexLower(Encoding.UTF8.GetBytes(identity));
            parameters.Add(new QueryParameter(StringTable.aEK(), hash));
            return parameters;
        }

        /// <summary>
        /// First tries without a proxy (flag false, empty host, port 0, empty credentials); only
        /// when that returns no items does it repeat the call with the configured proxy settings.
        /// </summary>
        private static IList FetchNews()
        {
            ArrayList news = new ArrayList();
            // AutoSaveInterval is passed by reference to both calls, so the client may change the
            // configured value.
            news.AddRange(NewsClient.GetInstance().FetchNews(false, string.Empty, 0, string.Empty, string.Empty, ref AppConfig.k().AutoSaveInterval));
            if (news.Count == 0)
            {
                // The second attempt runs only on an empty first result, so a first call that
                // returns items never touches the proxy settings.
                news.AddRange(NewsClient.GetInstance().FetchNews(AppConfig.k().UseSystemProxy, AppConfig.k().ProxyHost, AppConfig.k().ProxyPort, AppConfig.k().ProxyUser, AppConfig.k().ProxyPassword, ref AppConfig.k().AutoSaveInterval));
            }
            return news;
        }

        /// <summary>
        /// Turns each fetched item into a news row and one notification per user from
        /// RecordCommands.LoadAll, then writes all news rows through InsertReports and afterwards
        /// all notifications in one InsertNotifications call. Two items and three users give two
        /// news rows and six notifications.
        /// </summary>
        private static void SaveNews(IList news, IDbConnection connection)
        {
            CreditorRegistry.J notifications = new CreditorRegistry.J();
            CreditorRegistry.e newsSet = new CreditorRegistry.e();
            ManagerReportDataAccess reports = new ManagerReportDataAccess();
            foreach (NewsItem item in news)
            {
                CreditorRegistry.e.eqz row = newsSet.A.e();
                row.A = Guid.NewGuid();
                row.a = item.Body.Trim();
                row.B = item.Important;
                row.b = item.Title;
                row.C = item.Voting;
                // ActiveTo is optional: an empty or unparseable value leaves c unset, and a parsed
                // value keeps only its date part. DateTime.TryParse follows the current culture.
                if (!string.IsNullOrEmpty(item.ActiveTo))
                {
                    DateTime activeTo = DateTime.MinValue;
                    if (DateTime.TryParse(item.ActiveTo, out activeTo))
                    {
                        row.c = activeTo.Date;
                    }
                }
                newsSet.A.A(row);
                // Adds the row to the process-wide list that NewsUpdated subscribers receive.
                if (!LoadedNews.Contains(row))
                {
                    LoadedNews.Add(row);
                }
                // The user list is loaded from the database again for every news item.
                foreach (QueryResult.exh user in RecordCommands.LoadAll(connection).A)
                {
                    CreditorRegistry.J.esj notification = NewNotificationRow(notifications);
                    // a is set to 3 and b to the news row's A; D takes each user's A, so every
                    // user gets a separate notification row for the same news row.
                    notification.a = 3;
                    notification.b = row.A;
                    notification.e = DateTime.Now;
                    notification.C = null;
                    notification.D = user.A;
                    notification.c = false;
                    notification.F = 2;
                    notification.d = item.Title;
                    notifications.A.A(notification);
                }
            }
            // News rows are written before the notifications that point to them, in two separate
            // writes.
            reports.InsertReports(newsSet, connection);
            InsertNotifications(notifications, connection);
        }

        /// <summary>
        /// Creates reminders for actions of the given procedures that fall in a window starting
        /// today. With remindEarly the window is two days under state a; otherwise it is daysAhead
        /// + 1 days under state A. PostgreSQL connections read actions in pages, others in one
        /// query. Every exception is caught and logged at debug level, so nothing from here reaches
        /// the caller.
        /// </summary>
        public static void CreateActionReminders(ManagerProcedureDataSet procedures, Guid userId, int daysAhead, bool remindEarly, IDbConnection connection)
        {
            try
            {
                if (!procedures.A.Any())
                {
                    return;
                }
                DateTime from = DateTime.Now.Date;
                DateTime to = from;
                RecordHelper.ApprovalState state = RecordHelper.ApprovalState.A;
                // With daysAhead 3 and remindEarly false, to is today + 4 days; the filter later
                // treats to as exclusive, so actions up to the end of today + 3 qualify.
                if (remindEarly)
                {
                    to = to.AddDays(2d);
                    state = RecordHelper.ApprovalState.a;
                }
                else
                {
                    to = to.AddDays((double)(daysAhead + 1));
                }
                // Only the PostgreSQL path pages its reads; the query text is the same for both
                // paths until the paged version wraps it.
                if (GARTARO.DBHelpers.DBCommandsHelper.IsPostgresql(connection))
                {
                    LoadActionRemindersPaged(procedures, userId, from, to, state, connection);
                }
                else
                {
                    LoadActionReminders(procedures, userId, from, to, state, connection);
                }
            }
            catch (Exception)
            {
                Log.DebugFormat(StringTable.aEk(), new object[0]);
            }
        }

        /// <summary>
        /// Concatenates the adapter's UpdateCommand text, the procedure filter with a StringTable
        /// prefix, and a clause listing record ids of this user's existing eyr.A notifications in
        /// the given state. BuildExclusionFilter reads the database, so building the query costs
        /// one extra load.
        /// </summary>
        private static string BuildActionQuery(ActionListAdapter adapter, ManagerProcedureDataSet procedures, Guid userId, RecordHelper.ApprovalState state, IDbConnection connection)
        {
            return adapter.UpdateCommand.CommandText + BuildProcedureFilter(procedures, connection, StringTable.aEL()) + BuildExclusionFilter(RecordHelper.eyr.A, userId, StringTable.aEl(), state, connection);
        }

        /// <summary>
        /// Loads all matching actions at once, fills their related records, keeps those with aU()
        /// false and O in [from, to), and passes the kept ones to AddActionNotifications.
        /// </summary>
        private static void LoadActionReminders(ManagerProcedureDataSet procedures, Guid userId, DateTime from, DateTime to, RecordHelper.ApprovalState state, IDbConnection connection)
        {
            try
            {
                ActionListAdapter adapter = new ActionListAdapter(ref connection);
                CreditorRegistry.M loaded = new CreditorRegistry.M();
                adapter.DataAdapter.SelectCommand = adapter.CreateCommand2(BuildActionQuery(adapter, procedures, userId, state, connection));
                adapter.DataAdapter.Fill(loaded);
                // Related records are loaded before filtering and copying, so the copied rows
                // carry whatever DocumentRecordService filled in.
                DocumentRecordService.LoadRelatedRecords(loaded, connection);
                CreditorRegistry.M selected = new CreditorRegistry.M();
                foreach (CreditorRegistry.M.eth action in loaded.A)
                {
                    // from inclusive, to exclusive: with from today and to today + 2, actions
                    // today and tomorrow qualify but not the day after.
                    if (!action.aU() && DateTime.Compare(action.O, from) >= 0 && DateTime.Compare(action.O, to) < 0)
                    {
                        // Rows are copied by ItemArray into a new set because a DataRow that
                        // belongs to one table cannot be added to another.
                        CreditorRegistry.M.eth copy = selected.A.t();
                        copy.ItemArray = action.ItemArray;
                        selected.A.A(copy);
                    }
                }
                AddActionNotifications(selected, userId, state, connection);
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.aEM(), ex);
            }
        }

        /// <summary>
        /// Same as LoadActionReminders but reads pages of 5000 rows: the base query, page size and
        /// offset are formatted into a StringTable template, the offset grows by 5000 after each
        /// page (0, 5000, 10000, ...), and the loop stops at the first empty page. Each page's
        /// actions are notified before the next page is read.
        /// </summary>
        private static void LoadActionRemindersPaged(ManagerProcedureDataSet procedures, Guid userId, DateTime from, DateTime to, RecordHelper.ApprovalState state, IDbConnection connection)
        {
            try
            {
                ActionListAdapter adapter = new ActionListAdapter(ref connection);
                // The base query, including the clause of existing notifications, is built once
                // before paging, so notifications inserted for earlier pages are not part of it.
                string query = BuildActionQuery(adapter, procedures, userId, state, connection);
                long offset = 0L;
                while (true)
                {
                    CreditorRegistry.M loaded = new CreditorRegistry.M();
                    // A new select command is created for every page from the same base text; only
                    // the offset differs between pages.
                    adapter.DataAdapter.SelectCommand = adapter.CreateCommand2(string.Format(StringTable.aEm(), query, 5000L, offset));
                    adapter.DataAdapter.Fill(loaded);
                    // An empty page is the only exit of the loop; an exception leaves through the
                    // catch below.
                    if (!loaded.A.Any())
                    {
                        break;
                    }
                    DocumentRecordService.LoadRelatedRecords(loaded, connection);
                    CreditorRegistry.M selected = new CreditorRegistry.M();
                    foreach (CreditorRegistry.M.eth action in loaded.A)
                    {
                        if (!action.aU() && DateTime.Compare(action.O, from) >= 0 && DateTime.Compare(action.O, to) < 0)
                        {
                            CreditorRegistry.M.eth copy = selected.A.t();
                            copy.ItemArray = action.ItemArray;
                            selected.A.A(copy);
                        }
                    }
                    AddActionNotifications(selected, userId, state, connection);
                    // Both per-page sets are disposed before the next page is read.
                    loaded.Dispose();
                    selected.Dispose();
                    offset += 5000L;
                }
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.aEM(), ex);
            }
        }

        /// <summary>
        /// Creates or refreshes one deadline notification for a procedure whose a equals the
        /// OwnershipType2.e Guid and whose Column02 is not null; anything else returns quietly. The
        /// window opens two months plus 45 days after DateValue4 and closes 15 days later, both
        /// ends inclusive.
        /// </summary>
        public static void CreateDeadlineReminder(ManagerProcedureDataSet.ManagerProcedureRow procedure, DebtorTable.DebtorRow debtor, Guid userId, IDbConnection connection)
        {
            try
            {
                if (procedure == null || procedure.a != RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.e) || procedure.IsColumn02Null())
                {
                    return;
                }
                DateTime now = DateTime.Now;
                // From month 3 day 1: two months give month 5 day 1, plus 45 days gives month 6
                // day 15, and end is month 6 day 30.
                DateTime start = procedure.DateValue4.AddMonths(2).AddDays(45d);
                DateTime end = start.AddDays(15d);
                if (DateTime.Compare(now, start) >= 0 && DateTime.Compare(now, end) <= 0)
                {
                    // A null connection falls back to DbConnectionManager.Connection for this
                    // load; SaveNotifications below applies the same fallback.
                    CreditorRegistry.J notifications = LoadNotifications(RecordHelper.ApprovalState.A, RecordHelper.eyr.a, userId, connection ?? DbConnectionManager.Connection);
                    string text = string.Format(StringTable.aEN(), end.ToShortDateString(), debtor == null ? string.Empty : debtor.B, procedure.E);
                    if (notifications.A.Any())
                    {
                        // A match needs b equal to the procedure id and a text containing a
                        // StringTable marker; a match with a different date e gets its text and
                        // date replaced and E and c reset to false instead of a second row.
                        CreditorRegistry.J.esj existing = notifications.A.FirstOrDefault(n => n.b == procedure.IdentifierValue4 && n.d.Contains(StringTable.cYk()));
                        if (existing == null)
                        {
                            notifications.A.A(CreateNotificationRow(notifications, procedure.IdentifierValue4, end, userId, RecordHelper.ApprovalState.A, RecordHelper.eyr.a, text));
                        }
                        else if (DateTime.Compare(existing.e, end) != 0)
                        {
                            existing.d = text;
                            existing.e = end;
                            existing.E = false;
                            existing.c = false;
                        }
                    }
                    else
                    {
                        notifications.A.A(CreateNotificationRow(notifications, procedure.IdentifierValue4, end, userId, RecordHelper.ApprovalState.A, RecordHelper.eyr.a, text));
                    }
                    // HasChanges is false when the matching row already carries the same end date,
                    // so nothing is written then.
                    if (notifications.HasChanges())
                    {
                        SaveNotifications(notifications, connection);
                    }
                }
            }
            catch (Exception ex)
            {
                // Rewrapped in a plain Exception with the original as inner exception, unlike the
                // DataAccessException used by most methods here.
                throw new Exception(StringTable.aEn(), ex);
            }
        }

        /// <summary>
        /// Runs the reminder passes in a fixed order for one user, all relative to nowDate:
        /// assembly reminders, then meeting notice and creditor meeting reminders for two future
        /// windows, meeting result and minutes reminders for a window in the past, then deadline
        /// reminders per procedure. Nothing runs when procedures is null or procedures.A.au is
        /// zero.
        /// </summary>
        public static void CreateAllReminders(ManagerProcedureDataSet procedures, DebtorTable debtors, Guid userId, int daysAhead, bool remindEarly, IDbConnection connection, DateTime nowDate = default(DateTime))
        {
            // A default DateTime equals DateTime.MinValue, which marks that no date was given;
            // today's date part is used then.
            if (DateTime.Compare(nowDate, DateTime.MinValue) == 0)
            {
                nowDate = DateTime.Now.Date;
            }
            if (procedures != null && procedures.A.au > 0)
            {
                DateTime from = nowDate;
                DateTime to = nowDate.AddDays((double)(daysAhead + 1));
                // Assembly reminders cover nowDate to nowDate + daysAhead + 1 under state A; with
                // remindEarly a second pass covers nowDate to nowDate + 2 under state a.
                CreateAssemblyReminders(procedures, userId, from, to, RecordHelper.ApprovalState.A, nowDate, connection);
                if (remindEarly)
                {
                    to = nowDate.AddDays(2d);
                    CreateAssemblyReminders(procedures, userId, from, to, RecordHelper.ApprovalState.a, nowDate, connection);
                }
                // Two windows, 14 and 30 days out: with daysAhead 3 they run from nowDate + 14 to
                // nowDate + 18 and from nowDate + 30 to nowDate + 34.
                from = nowDate.AddDays(14d);
                to = from.AddDays((double)(daysAhead + 1));
                CreateMeetingNoticeReminders(procedures, debtors, userId, from, to, RecordHelper.ApprovalState.A, connection);
                CreateCreditorMeetingReminders(procedures, debtors, userId, from, to, RecordHelper.ApprovalState.A, connection);
                from = nowDate.AddDays(30d);
                to = from.AddDays((double)(daysAhead + 1));
                CreateMeetingNoticeReminders(procedures, debtors, userId, from, to, RecordHelper.ApprovalState.A, connection);
                CreateCreditorMeetingReminders(procedures, debtors, userId, from, to, RecordHelper.ApprovalState.A, connection);
                // daysBack is the negated daysAhead, capped at 5: daysAhead 7 gives -5, daysAhead
                // 3 gives -3. The result window then starts at nowDate + daysBack and runs two
                // days, e.g. nowDate - 5 to nowDate - 3.
                int daysBack = -(daysAhead > 4 ? 5 : daysAhead);
                from = nowDate.AddDays((double)daysBack);
                to = from.AddDays(2d);
                CreateMeetingResultReminders(procedures, debtors, userId, from, to, RecordHelper.ApprovalState.A, connection);
                // from is recomputed through the working-day calendar while to keeps the value set
                // for the result window; a MinValue answer falls back to five days back.
                from = Calendar.SubtractDays(nowDate, daysBack);
                if (DateTime.Compare(from, DateTime.MinValue) == 0)
                {
                    from = nowDate.AddDays(-5d);
                }
                CreateMeetingMinutesReminders(procedures, debtors, userId, from, to, connection);
                // Deadline reminders run last and use their own window per procedure, not from or
                // to.
                CreateDeadlineReminders(procedures, debtors, userId, connection);
            }
        }

        /// <summary>
        /// Runs CreateDeadlineReminder for each procedure with its debtor matched by debtor A equal
        /// to procedure B; a debtor that is not found is passed as null and gives an empty name in
        /// the text.
        /// </summary>
        private static void CreateDeadlineReminders(ManagerProcedureDataSet procedures, DebtorTable debtors, Guid userId, IDbConnection connection)
        {
            foreach (ManagerProcedureDataSet.ManagerProcedureRow procedure in procedures.A)
            {
                CreateDeadlineReminder(procedure, debtors.A.FirstOrDefault(d => d.A == procedure.B), userId, connection);
            }
        }

        /// <summary>
        /// Adds a quarterly report reminder for each open procedure of OwnershipType2.E or e that
        /// has a debtor, when the current quarter's last day falls in [nowDate, nowDate + daysAhead
        /// + 14]. daysAhead is read from AppConfig AutoSaveMinutes. A procedure whose existing
        /// eyr.D notifications already include that quarter end is skipped.
        /// </summary>
        public static void CreateQuarterlyReminders(ManagerProcedureDataSet procedures, DebtorTable debtors, Guid userId, IDbConnection connection, DateTime nowDate = default(DateTime))
        {
            try
            {
                if (DateTime.Compare(nowDate, DateTime.MinValue) == 0)
                {
                    nowDate = DateTime.Now.Date;
                }
                int daysAhead = AppConfig.k().AutoSaveMinutes;
                if (procedures != null && procedures.A.au > 0)
                {
                    DateTime from = nowDate;
                    DateTime to = nowDate.AddDays((double)daysAhead).AddDays(14d);
                    // The filter is column = E Guid, a StringTable joiner, column = e Guid, each
                    // Guid written through the provider's template; LoadOpenProcedures places it
                    // between two StringTable texts.
                    string column = StringTable.aEO();
                    StringBuilder filter = new StringBuilder();
                    filter.Append(column);
                    if (DbConnectionManager.GetConnectionKind(connection) == DbConnectionManager.ConnectionKind.OleDb)
                    {
                        filter.AppendFormat(StringTable.CachedString740(), RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.E));
                    }
                    else
                    {
                        filter.AppendFormat(StringTable.CachedString739(), RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.E));
                    }
                    filter.Append(StringTable.aDi()).Append(column);
                    if (DbConnectionManager.GetConnectionKind(connection) == DbConnectionManager.ConnectionKind.OleDb)
                    {
                        filter.AppendFormat(StringTable.CachedString740(), RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.e));
                    }
                    else
                    {
                        filter.AppendFormat(StringTable.CachedString739(), RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.e));
                    }
                    // Only procedures that are both in the given set and returned by
                    // SelectOpenedCommand with this filter are considered.
                    ManagerProcedureDataSet openProcedures = LoadOpenProcedures(procedures, connection, filter.ToString());
                    CreditorRegistry.J notifications = LoadNotifications(RecordHelper.ApprovalState.A, RecordHelper.eyr.D, userId, connection);
                    foreach (ManagerProcedureDataSet.ManagerProcedureRow procedure in openProcedures.A)
                    {
                        // Quarter end depends only on nowDate's month: months 1 to 3 give day 31
                        // of month 3, 4 to 6 day 30 of month 6, 7 to 9 day 30 of month 9, 10 to 12
                        // day 31 of month 12.
                        DateTime quarterEnd;
                        if (nowDate.Month < 4)
                        {
                            quarterEnd = new DateTime(nowDate.Year, 3, 31);
                        }
                        else if (nowDate.Month < 7)
                        {
                            quarterEnd = new DateTime(nowDate.Year, 6, 30);
                        }
                        else if (nowDate.Month < 10)
                        {
                            quarterEnd = new DateTime(nowDate.Year, 9, 30);
                        }
                        else
                        {
                            quarterEnd = new DateTime(nowDate.Year, 12, 31);
                        }
                        // Example: nowDate month 3 day 25 and daysAhead 3 give a window up to
                        // month 4 day 11, which contains month 3 day 31, so a reminder is due.
                        if (DateTime.Compare(quarterEnd, from) >= 0 && DateTime.Compare(quarterEnd, to) <= 0)
                        {
                            DebtorTable.DebtorRow debtor = debtors.A.FirstOrDefault(d => d.A == procedure.B);
                            if (debtor != null)
                            {
                                // The list loaded before the loop is not updated by the inserts
                                // made here; each insert is its own write through
                                // AddQuarterlyReportNotification.
                                if (notifications.A.f > 0)
                                {
                                    if (notifications.A.Rows.Cast<CreditorRegistry.J.esj>().FirstOrDefault(n => n.b == procedure.IdentifierValue4 && DateTime.Compare(n.e, quarterEnd) == 0) == null)
                                    {
                                        AddQuarterlyReportNotification(procedure, debtor, userId, RecordHelper.ApprovalState.A, quarterEnd, connection);
                                    }
                                }
                                else
                                {
                                    AddQuarterlyReportNotification(procedure, debtor, userId, RecordHelper.ApprovalState.A, quarterEnd, connection);
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.aEo(), ex);
            }
        }

        /// <summary>
        /// Reminds about reports due every three months from a procedure's start, for open
        /// procedures of OwnershipType2.Secondary or Primary. A due date qualifies when inside
        /// [today, today + daysAhead + 1], after the start and not after the limit. A procedure
        /// that already has an eyr.H notification for that date is skipped.
        /// </summary>
        public static void CreatePeriodicReportReminders(ManagerProcedureDataSet procedures, DebtorTable debtors, Guid userId, IDbConnection connection, DateTime nowDate = default(DateTime))
        {
            try
            {
                if (DateTime.Compare(nowDate, DateTime.MinValue) == 0)
                {
                    nowDate = DateTime.Now.Date;
                }
                int daysAhead = AppConfig.k().AutoSaveMinutes;
                if (procedures != null && procedures.A.au > 0)
                {
                    DateTime from = nowDate.Date;
                    DateTime to = nowDate.Date.AddDays((double)(daysAhead + 1));
                    // Both Guids are written through the provider's template before being placed
                    // in the filter text, as in CreateQuarterlyReminders.
                    string secondary = RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Secondary).ToString();
                    string primary = RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Primary).ToString();
                    if (DbConnectionManager.GetConnectionKind(connection) == DbConnectionManager.ConnectionKind.OleDb)
                    {
                        secondary = string.Format(StringTable.CachedString740(), secondary);
                        primary = string.Format(StringTable.CachedString740(), primary);
                    }
                    else
                    {
                        secondary = string.Format(StringTable.CachedString739(), secondary);
                        primary = string.Format(StringTable.CachedString739(), primary);
                    }
                    StringBuilder filter = new StringBuilder();
                    filter.Append(StringTable.aEO()).Append(secondary);
                    filter.Append(StringTable.aDi()).Append(StringTable.aEO()).Append(primary);
                    ManagerProcedureDataSet openProcedures = LoadOpenProcedures(procedures, connection, filter.ToString());
                    CreditorRegistry.J notifications = LoadNotifications(RecordHelper.ApprovalState.A, RecordHelper.eyr.H, userId, connection);
                    foreach (ManagerProcedureDataSet.ManagerProcedureRow procedure in openProcedures.A)
                    {
                        // limit defaults to the window end; DateValue8 replaces it when Column15
                        // is set, otherwise DateValue2 when Bk() is false.
                        DateTime limit = to;
                        DateTime start;
                        if (procedure.IsColumn36Null())
                        {
                            start = procedure.DateValue1;
                        }
                        else
                        {
                            start = procedure.DateValue13;
                        }
                        if (procedure.IsColumn15Null())
                        {
                            if (!procedure.Bk())
                            {
                                limit = procedure.DateValue2;
                            }
                        }
                        else
                        {
                            limit = procedure.DateValue8;
                        }
                        // AlignToPeriod gives the last three-month step from start not after the
                        // window end; when that step fails any of the four checks, one step later
                        // is tried.
                        DateTime due = AlignToPeriod(start, to, 3);
                        // Example: start month 1 day 15, window today month 7 day 6 to month 7 day
                        // 10: the step is month 4 day 15, before the window, so month 7 day 15 is
                        // tried, which is after the end; no reminder.
                        if (!(DateTime.Compare(due, from) >= 0 && DateTime.Compare(due, to) <= 0 && DateTime.Compare(due, start) > 0 && DateTime.Compare(due, limit) <= 0))
                        {
                            due = due.AddMonths(3);
                        }
                        if (DateTime.Compare(due, from) >= 0 && DateTime.Compare(due, to) <= 0 && DateTime.Compare(due, start) > 0 && DateTime.Compare(due, limit) <= 0)
                        {
                            DebtorTable.DebtorRow debtor = debtors.A.FirstOrDefault(d => d.A == procedure.B);
                            if (debtor != null)
                            {
                                if (notifications.A.f > 0)
                                {
                                    if (notifications.A.Rows.Cast<CreditorRegistry.J.esj>().FirstOrDefault(n => n.b == procedure.IdentifierValue4 && DateTime.Compare(n.e, due) == 0) == null)
                                    {
                                        AddMeetingReportNotification(procedure, debtor, userId, RecordHelper.ApprovalState.A, due, connection);
                                    }
                                }
                                else
                                {
                                    AddMeetingReportNotification(procedure, debtor, userId, RecordHelper.ApprovalState.A, due, connection);
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.aEP(), ex);
            }
        }

        /// <summary>
        /// Counts whole months from start to end, not counting a last month whose day has not been
        /// reached, rounds that down to a multiple of periodMonths and adds it to start. Same year,
        /// start month 1 day 8 to end month 7 day 10 gives 6 and returns month 7 day 8.
        /// </summary>
        private static DateTime AlignToPeriod(DateTime start, DateTime end, int periodMonths)
        {
            int years = end.Year - start.Year;
            int months = end.Month - start.Month;
            int days = end.Day - start.Day;
            int totalMonths;
            // Across a year boundary with end's month not after start's, months are the rest of
            // the start year plus end's month: start month 11 day 5 to end month 2 day 20 next
            // year gives 3.
            if (years > 0)
            {
                if (months > 0)
                {
                    totalMonths = years * 12 + months;
                }
                else
                {
                    totalMonths = (years - 1) * 12 + (12 - start.Month + end.Month);
                }
            }
            else
            {
                totalMonths = months;
            }
            // A negative day difference means the last month is incomplete: start day 15 and end
            // day 10 take one month off the count.
            if (days < 0)
            {
                totalMonths--;
            }
            // Subtracting the remainder rounds down: 5 months with a 3-month period gives 3, and 6
            // stays 6.
            return start.AddMonths(totalMonths - totalMonths % periodMonths);
        }

        /// <summary>
        /// For each procedure, takes DateValue14, or DateValue3 when Column37 is null, as the base
        /// date. Procedures of OwnershipType2.E, e, B or D are due three working days later and
        /// must fall in [today, today + 1]; others are due ten calendar days later within [today,
        /// today + 1 + daysAhead]. Existing eyr.E notifications with the same procedure and date
        /// prevent a second one.
        /// </summary>
        public static void CreatePublicationReminders(ManagerProcedureDataSet procedures, DebtorTable debtors, Guid userId, IDbConnection connection, DateTime nowDate = default(DateTime))
        {
            try
            {
                if (DateTime.Compare(nowDate, DateTime.MinValue) == 0)
                {
                    nowDate = DateTime.Now.Date;
                }
                int daysAhead = AppConfig.k().AutoSaveMinutes;
                if (procedures != null && procedures.A.au > 0)
                {
                    DateTime from = nowDate;
                    CreditorRegistry.J notifications = LoadNotifications(RecordHelper.ApprovalState.A, RecordHelper.eyr.E, userId, connection);
                    foreach (ManagerProcedureDataSet.ManagerProcedureRow procedure in procedures.A)
                    {
                        // to is reset inside the loop because the other branch widens it for one
                        // procedure only.
                        DateTime to = nowDate.AddDays(1d);
                        DateTime due;
                        if (procedure.IsColumn37Null())
                        {
                            due = procedure.DateValue3;
                        }
                        else
                        {
                            due = procedure.DateValue14;
                        }
                        // Four ownership Guids take the working-day path; every other type takes
                        // the ten-day path.
                        if (procedure.a == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.E) || procedure.a == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.e) || procedure.a == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.B) || procedure.a == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.D))
                        {
                            // A MinValue result means the calendar gave no answer; plain + 3 days
                            // is used instead.
                            DateTime workingDay = Calendar.AddDays2(due, 3);
                            due = DateTime.Compare(workingDay, DateTime.MinValue) == 0 ? due.AddDays(3d) : workingDay;
                        }
                        else
                        {
                            to = to.AddDays((double)daysAhead);
                            due = due.AddDays(10d);
                        }
                        if (DateTime.Compare(due, from) >= 0 && DateTime.Compare(due, to) <= 0)
                        {
                            DebtorTable.DebtorRow debtor = debtors.A.FirstOrDefault(d => d.A == procedure.B);
                            if (debtor != null)
                            {
                                if (notifications.A.f > 0)
                                {
                                    if (notifications.A.Rows.Cast<CreditorRegistry.J.esj>().FirstOrDefault(n => n.b == procedure.IdentifierValue4 && DateTime.Compare(n.e, due) == 0) == null)
                                    {
                                        AddProcedureNotification(procedure, debtor, userId, RecordHelper.ApprovalState.A, due, RecordHelper.eyr.E, connection);
                                    }
                                }
                                else
                                {
                                    AddProcedureNotification(procedure, debtor, userId, RecordHelper.ApprovalState.A, due, RecordHelper.eyr.E, connection);
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.aEp(), ex);
            }
        }

        /// <summary>
        /// Creates reminders of the given kind due three working days after a procedure's base date
        /// (DateValue14, or DateValue3 when Column37 is null), within [today, today + 1]. For kind
        /// eyr.G only procedures of OwnershipType2.Secondary, Primary, A and C are considered.
        /// </summary>
        public static void CreateKindReminders(ManagerProcedureDataSet procedures, DebtorTable debtors, Guid userId, RecordHelper.eyr kind, IDbConnection connection, DateTime nowDate = default(DateTime))
        {
            try
            {
                if (DateTime.Compare(nowDate, DateTime.MinValue) == 0)
                {
                    nowDate = DateTime.Now.Date;
                }
                if (procedures != null && procedures.A.au > 0)
                {
                    DateTime from = nowDate;
                    DateTime to = nowDate.AddDays(1d);
                    CreditorRegistry.J notifications = LoadNotifications(RecordHelper.ApprovalState.A, kind, userId, connection);
                    IEnumerable<ManagerProcedureDataSet.ManagerProcedureRow> selected;
                    // Only eyr.G narrows the procedures; any other kind walks every row of
                    // procedures.A.
                    if (kind == RecordHelper.eyr.G)
                    {
                        Guid[] kinds = new Guid[]
                        {
                            RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Secondary),
                            RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Primary),
                            RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.A),
                            RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.C)
                        };
                        // ToList runs the Guid filter once, so the loop below does not evaluate it
                        // again.
                        selected = procedures.A.Where(p => kinds.Contains(p.a)).ToList();
                    }
                    else
                    {
                        selected = procedures.A;
                    }
                    foreach (ManagerProcedureDataSet.ManagerProcedureRow procedure in selected)
                    {
                        // Procedures with Bl() or Bj() true, or whose DateValue3 equals
                        // DateValue1, get no reminder of this kind.
                        if (!procedure.Bl() && !procedure.Bj() && DateTime.Compare(procedure.DateValue3, procedure.DateValue1) != 0)
                        {
                            DateTime due;
                            if (procedure.IsColumn37Null())
                            {
                                due = procedure.DateValue3;
                            }
                            else
                            {
                                due = procedure.DateValue14;
                            }
                            // Same fallback as elsewhere: a MinValue from the calendar gives plain
                            // + 3 days.
                            DateTime workingDay = Calendar.AddDays2(due, 3);
                            due = DateTime.Compare(workingDay, DateTime.MinValue) == 0 ? due.AddDays(3d) : workingDay;
                            if (DateTime.Compare(due, from) >= 0 && DateTime.Compare(due, to) <= 0)
                            {
                                DebtorTable.DebtorRow debtor = debtors.A.FirstOrDefault(d => d.A == procedure.B);
                                if (debtor != null)
                                {
                                    if (notifications.A.f > 0)
                                    {
                                        if (notifications.A.Rows.Cast<CreditorRegistry.J.esj>().FirstOrDefault(n => n.b == procedure.IdentifierValue4 && DateTime.Compare(n.e, due) == 0) == null)
                                        {
                                            AddProcedureNotification(procedure, debtor, userId, RecordHelper.ApprovalState.A, due, kind, connection);
                                        }
                                    }
                                    else
                                    {
                                        AddProcedureNotification(procedure, debtor, userId, RecordHelper.ApprovalState.A, due, kind, connection);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.aEQ(), ex);
            }
        }

        /// <summary>
        /// Base date is DateValue8, or DateValue2 when Column15 is null. For OwnershipType2.E and
        /// e, due is three working days later and the window ends one working day after today; for
        /// others, due is ten calendar days later and the window ends daysAhead + 1 days after
        /// today. Each qualifying procedure with a debtor and no same-date eyr.e notification gets
        /// one inserted immediately.
        /// </summary>
        public static void CreateRegisterClosingReminders(ManagerProcedureDataSet procedures, DebtorTable debtors, Guid userId, int daysAhead, IDbConnection connection, DateTime nowDate = default(DateTime))
        {
            try
            {
                if (DateTime.Compare(nowDate, DateTime.MinValue) == 0)
                {
                    nowDate = DateTime.Now.Date;
                }
                if (procedures != null && procedures.A.au > 0)
                {
                    DateTime from = nowDate;
                    CreditorRegistry.J notifications = LoadNotifications(RecordHelper.ApprovalState.A, RecordHelper.eyr.e, userId, connection);
                    foreach (ManagerProcedureDataSet.ManagerProcedureRow procedure in procedures.A)
                    {
                        DateTime to = nowDate.AddDays(1d);
                        DateTime due;
                        if (procedure.IsColumn15Null())
                        {
                            due = procedure.DateValue2;
                        }
                        else
                        {
                            due = procedure.DateValue8;
                        }
                        // Only two ownership Guids take the working-day path here, fewer than in
                        // CreatePublicationReminders.
                        if (procedure.a == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.E) || procedure.a == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.e))
                        {
                            DateTime workingDay = Calendar.AddDays2(due, 3);
                            due = DateTime.Compare(workingDay, DateTime.MinValue) == 0 ? due.AddDays(3d) : workingDay;
                            // Both working-day results fall back to plain day addition when the
                            // calendar returns MinValue.
                            to = Calendar.AddDays2(nowDate, 1);
                            if (DateTime.Compare(to, DateTime.MinValue) == 0)
                            {
                                to = nowDate.AddDays(1d);
                            }
                        }
                        else
                        {
                            to = to.AddDays((double)daysAhead);
                            due = due.AddDays(10d);
                        }
                        if (DateTime.Compare(due, from) >= 0 && DateTime.Compare(due, to) <= 0)
                        {
                            DebtorTable.DebtorRow debtor = debtors.A.FirstOrDefault(d => d.A == procedure.B);
                            if (debtor != null)
                            {
                                if (notifications.A.f > 0)
                                {
                                    if (notifications.A.Rows.Cast<CreditorRegistry.J.esj>().FirstOrDefault(n => n.b == procedure.IdentifierValue4 && DateTime.Compare(n.e, due) == 0) == null)
                                    {
                                        AddProcedureNotification(procedure, debtor, userId, RecordHelper.ApprovalState.A, due, RecordHelper.eyr.e, connection);
                                    }
                                }
                                else
                                {
                                    AddProcedureNotification(procedure, debtor, userId, RecordHelper.ApprovalState.A, due, RecordHelper.eyr.e, connection);
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.aEq(), ex);
            }
        }

        /// <summary>
        /// Reads a JSON list of RecordInfo from each procedure's TextValue18 and, for entries whose
        /// Name equals either of two StringTable names and that have a Deadline, reminds when the
        /// day after the deadline by working-day calendar falls between today and the next working
        /// day. Malformed JSON throws and is rethrown as DataAccessException, ending the whole run.
        /// </summary>
        public static void CreateDeadlineInfoReminders(ManagerProcedureDataSet procedures, DebtorTable debtors, Guid userId, IDbConnection connection, DateTime nowDate = default(DateTime))
        {
            try
            {
                if (DateTime.Compare(nowDate, DateTime.MinValue) == 0)
                {
                    nowDate = DateTime.Now.Date;
                }
                if (procedures != null && procedures.A.au > 0)
                {
                    string firstName = StringTable.aER();
                    string secondName = StringTable.aEr();
                    DateTime from = nowDate.Date;
                    DateTime to = Calendar.AddDays2(nowDate, 1);
                    if (DateTime.Compare(to, DateTime.MinValue) == 0)
                    {
                        to = nowDate.AddDays(1d);
                    }
                    CreditorRegistry.J notifications = LoadNotifications(RecordHelper.ApprovalState.A, RecordHelper.eyr.f, userId, connection);
                    foreach (ManagerProcedureDataSet.ManagerProcedureRow procedure in procedures.A)
                    {
                        // A new serializer is created per procedure; text that deserialises to
                        // null is skipped by the check below.
                        List<RecordInfo> infos = new JavaScriptSerializer().Deserialize<List<RecordInfo>>(procedure.TextValue18);
                        if (infos != null)
                        {
                            foreach (RecordInfo info in infos)
                            {
                                // string.Equals here is ordinal and case-sensitive, so a name
                                // differing only in case does not match.
                                if (info.Name.Equals(firstName) || info.Name.Equals(secondName))
                                {
                                    if (info.Deadline.HasValue)
                                    {
                                        // The day after the deadline comes from the working-day
                                        // calendar; MinValue falls back to plain + 1 day.
                                        DateTime due = Calendar.AddDays2(info.Deadline.Value, 1);
                                        if (DateTime.Compare(due, DateTime.MinValue) == 0)
                                        {
                                            due = info.Deadline.Value.AddDays(1d);
                                        }
                                        // The window is [today, next working day], so on a day
                                        // before a weekend it can reach past a single calendar
                                        // day.
                                        if (DateTime.Compare(due, from) >= 0 && DateTime.Compare(due, to) <= 0)
                                        {
                                            DebtorTable.DebtorRow debtor = debtors.A.FirstOrDefault(d => d.A == procedure.B);
                                            if (debtor != null)
                                            {
                                                if (notifications.A.f > 0)
                                                {
                                                    if (notifications.A.Rows.Cast<CreditorRegistry.J.esj>().FirstOrDefault(n => n.b == procedure.IdentifierValue4 && DateTime.Compare(n.e, due) == 0) == null)
                                                    {
                                                        AddProcedureNotification(procedure, debtor, userId, RecordHelper.ApprovalState.A, due, RecordHelper.eyr.f, connection);
                                                    }
                                                }
                                                else
                                                {
                                                    AddProcedureNotification(procedure, debtor, userId, RecordHelper.ApprovalState.A, due, RecordHelper.eyr.f, connection);
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.aES(), ex);
            }
        }

        /// <summary>
        /// Loads assembly meetings of kind eyr.a in the window and turns them into notifications;
        /// any failure is rethrown as DataAccessException.
        /// </summary>
        private static void CreateAssemblyReminders(ManagerProcedureDataSet procedures, Guid userId, DateTime from, DateTime to, RecordHelper.ApprovalState state, DateTime nowDate, IDbConnection connection)
        {
            try
            {
                AddAssemblyNotifications(LoadAssemblies(procedures, userId, from, to, state, RecordHelper.eyr.a, connection), procedures, userId, state, nowDate, connection);
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.aEs(), ex);
            }
        }

        /// <summary>
        /// Builds the select from GetSelectAllByDateCommand, appends the procedure filter and then
        /// the clause listing existing notifications of the given kind, state and user, and binds
        /// the window ends as two parameters. The text must be complete before the parameters are
        /// added and Fill runs.
        /// </summary>
        private static DataSync.t LoadAssemblies(ManagerProcedureDataSet procedures, Guid userId, DateTime from, DateTime to, RecordHelper.ApprovalState state, RecordHelper.eyr kind, IDbConnection connection)
        {
            AssemblyDataAdapter adapter = new AssemblyDataAdapter(ref connection);
            DataSync.t result = new DataSync.t();
            adapter.DataAdapter.SelectCommand = adapter.GetSelectAllByDateCommand();
            IDbCommand command = adapter.DataAdapter.SelectCommand;
            command.CommandText = command.CommandText + BuildProcedureFilter(procedures, connection, StringTable.ao());
            command = adapter.DataAdapter.SelectCommand;
            // BuildExclusionFilter returns an empty string when no notifications exist, so nothing
            // is appended then.
            command.CommandText = command.CommandText + BuildExclusionFilter(kind, userId, StringTable.aET(), state, connection);
            DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aEt(), RecordHelper.ToDbValue(from));
            DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.abE(), RecordHelper.ToDbValue(to));
            adapter.DataAdapter.Fill(result);
            return result;
        }

        /// <summary>
        /// Same query built from an explicit row array, used by CreateMeetingMinutesReminders after
        /// it drops some ownership types.
        /// </summary>
        private static DataSync.t LoadAssemblies(ManagerProcedureDataSet.ManagerProcedureRow[] procedures, Guid userId, DateTime from, DateTime to, RecordHelper.ApprovalState state, RecordHelper.eyr kind, IDbConnection connection)
        {
            AssemblyDataAdapter adapter = new AssemblyDataAdapter(ref connection);
            DataSync.t result = new DataSync.t();
            adapter.DataAdapter.SelectCommand = adapter.GetSelectAllByDateCommand();
            IDbCommand command = adapter.DataAdapter.SelectCommand;
            command.CommandText = command.CommandText + BuildProcedureFilter(procedures, connection, StringTable.ao());
            command = adapter.DataAdapter.SelectCommand;
            command.CommandText = command.CommandText + BuildExclusionFilter(kind, userId, StringTable.aET(), state, connection);
            DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aEt(), RecordHelper.ToDbValue(from));
            DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.abE(), RecordHelper.ToDbValue(to));
            adapter.DataAdapter.Fill(result);
            return result;
        }

        /// <summary>
        /// Runs the adapter's SelectOpenedCommand restricted to the given procedures; a non-empty
        /// filter is appended between two StringTable texts. An empty filter adds no condition
        /// beyond the procedure list.
        /// </summary>
        private static ManagerProcedureDataSet LoadOpenProcedures(ManagerProcedureDataSet procedures, IDbConnection connection, string filter = "")
        {
            RegistryAdapter adapter = new RegistryAdapter(ref connection);
            ManagerProcedureDataSet result = new ManagerProcedureDataSet();
            adapter.DataAdapter.SelectCommand = adapter.SelectOpenedCommand;
            IDbCommand command = adapter.DataAdapter.SelectCommand;
            command.CommandText = command.CommandText + BuildProcedureFilter(procedures, connection, StringTable.aEL());
            // The default empty string skips this block; the procedure clause above is appended in
            // every case.
            if (!string.IsNullOrEmpty(filter))
            {
                command = adapter.DataAdapter.SelectCommand;
                command.CommandText = command.CommandText + StringTable.aau() + filter + StringTable.aB();
            }
            adapter.DataAdapter.Fill(result);
            return result;
        }

        /// <summary>
        /// Creates one notification per eyr.d meeting in the window whose H is not 2 and aa() is
        /// true, dated at meeting.B. The text carries the date 14 days before the meeting, the
        /// meeting date and time, the debtor name (initials for individuals, otherwise B) and
        /// procedure.E. All collected rows go in one InsertNotifications call.
        /// </summary>
        private static void CreateMeetingNoticeReminders(ManagerProcedureDataSet procedures, DebtorTable debtors, Guid userId, DateTime from, DateTime to, RecordHelper.ApprovalState state, IDbConnection connection)
        {
            try
            {
                DataSync.t meetings = LoadAssemblies(procedures, userId, from, to, state, RecordHelper.eyr.d, connection);
                if (meetings.A.m > 0)
                {
                    CreditorRegistry.J notifications = new CreditorRegistry.J();
                    foreach (DataSync.t.CreditorMeetingRow meeting in meetings.A)
                    {
                        // Meetings with H equal to 2 or aa() false are passed over without any row
                        // being made.
                        if (meeting.H != 2 && meeting.aa())
                        {
                            CreditorRegistry.J.esj notification = CreateNotificationRow(notifications, meeting.A, meeting.B, userId, state, RecordHelper.eyr.d);
                            // A meeting whose procedure or debtor is not found is never passed to
                            // notifications.A.A, even though its row was already built.
                            ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.A.FirstOrDefault(p => p.IdentifierValue4 == meeting.a);
                            if (procedure != null)
                            {
                                DebtorTable.DebtorRow debtor = debtors.A.FirstOrDefault(d => d.A == procedure.B);
                                if (debtor != null)
                                {
                                    string debtorName;
                                    if (DebtorRepository.IsIndividualDebtor(debtor))
                                    {
                                        debtorName = TextUtils.FormatNameInitials(debtor.w, debtor.X, debtor.x);
                                    }
                                    else
                                    {
                                        debtorName = debtor.B;
                                    }
                                    notification.d = string.Format(StringTable.aEU(), new object[]
                                    {
                                        meeting.B.AddDays(-14d).ToShortDateString(),
                                        meeting.B.ToShortDateString(),
                                        meeting.B.ToShortTimeString(),
                                        debtorName,
                                        procedure.E
                                    });
                                    notifications.A.A(notification);
                                }
                            }
                        }
                    }
                    // One insert for the whole batch; if it fails, none of this pass's rows are
                    // written.
                    InsertNotifications(notifications, connection);
                }
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.aEs(), ex);
            }
        }

        /// <summary>
        /// Like the notice pass but for kind eyr.C, and a meeting qualifies only when
        /// BulletinRepository.CountBulletinsSince returns at most 500 for it. Individuals get one
        /// text with initials; others get a longer text that also includes
        /// Calendar.SubtractDays(meeting.B, -5).
        /// </summary>
        private static void CreateCreditorMeetingReminders(ManagerProcedureDataSet procedures, DebtorTable debtors, Guid userId, DateTime from, DateTime to, RecordHelper.ApprovalState state, IDbConnection connection)
        {
            try
            {
                DataSync.t meetings = LoadAssemblies(procedures, userId, from, to, state, RecordHelper.eyr.C, connection);
                if (meetings.A.m > 0)
                {
                    CreditorRegistry.J notifications = new CreditorRegistry.J();
                    foreach (DataSync.t.CreditorMeetingRow meeting in meetings.A)
                    {
                        if (meeting.H != 2)
                        {
                            ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.A.FirstOrDefault(p => p.IdentifierValue4 == meeting.a);
                            if (procedure != null)
                            {
                                DebtorTable.DebtorRow debtor = debtors.A.FirstOrDefault(d => d.A == procedure.B);
                                if (debtor != null && BulletinRepository.CountBulletinsSince(meeting.a, meeting.B, DebtorRepository.IsDefaultDebtor(debtor), connection) < 501)
                                {
                                    CreditorRegistry.J.esj notification = CreateNotificationRow(notifications, meeting.A, meeting.B, userId, state, RecordHelper.eyr.C);
                                    string noticeDate = string.Empty;
                                    // The notice date is 30 days before the meeting when J is
                                    // true, otherwise 14 days.
                                    if (meeting.J)
                                    {
                                        noticeDate = meeting.B.AddDays(-30d).ToShortDateString();
                                    }
                                    else
                                    {
                                        noticeDate = meeting.B.AddDays(-14d).ToShortDateString();
                                    }
                                    if (DebtorRepository.IsIndividualDebtor(debtor))
                                    {
                                        string debtorName = TextUtils.FormatNameInitials(debtor.w, debtor.X, debtor.x);
                                        notification.d = string.Format(StringTable.aEu(), new object[]
                                        {
                                            noticeDate,
                                            meeting.B.ToShortDateString(),
                                            meeting.B.ToShortTimeString(),
                                            debtorName,
                                            procedure.E
                                        });
                                    }
                                    else
                                    {
                                        notification.d = string.Format(StringTable.aEV(), new object[]
                                        {
                                            noticeDate,
                                            Calendar.SubtractDays(meeting.B, -5).ToShortDateString(),
                                            meeting.B.ToShortDateString(),
                                            meeting.B.ToShortTimeString(),
                                            debtor.B,
                                            procedure.E
                                        });
                                    }
                                    notifications.A.A(notification);
                                }
                            }
                        }
                    }
                    InsertNotifications(notifications, connection);
                }
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.aEs(), ex);
            }
        }

        /// <summary>
        /// Considers every eyr.c meeting in the window and the text starts with the meeting date
        /// plus five calendar days. Rows are built before the procedure and debtor lookups; only
        /// those with both found are added.
        /// </summary>
        private static void CreateMeetingResultReminders(ManagerProcedureDataSet procedures, DebtorTable debtors, Guid userId, DateTime from, DateTime to, RecordHelper.ApprovalState state, IDbConnection connection)
        {
            try
            {
                DataSync.t meetings = LoadAssemblies(procedures, userId, from, to, state, RecordHelper.eyr.c, connection);
                if (meetings.A.m > 0)
                {
                    CreditorRegistry.J notifications = new CreditorRegistry.J();
                    foreach (DataSync.t.CreditorMeetingRow meeting in meetings.A)
                    {
                        CreditorRegistry.J.esj notification = CreateNotificationRow(notifications, meeting.A, meeting.B, userId, state, RecordHelper.eyr.c);
                        ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.A.FirstOrDefault(p => p.IdentifierValue4 == meeting.a);
                        if (procedure != null)
                        {
                            DebtorTable.DebtorRow debtor = debtors.A.FirstOrDefault(d => d.A == procedure.B);
                            if (debtor != null)
                            {
                                string debtorName;
                                if (DebtorRepository.IsIndividualDebtor(debtor))
                                {
                                    debtorName = TextUtils.FormatNameInitials(debtor.w, debtor.X, debtor.x);
                                }
                                else
                                {
                                    debtorName = debtor.B;
                                }
                                string meetingKind = StringTable.aEv();
                                // H equal to 2 only switches the StringTable word put in the text;
                                // such meetings are not skipped here, unlike the notice and
                                // assembly passes.
                                if (meeting.H == 2)
                                {
                                    meetingKind = StringTable.WQ();
                                }
                                notification.d = string.Format(StringTable.aEW(), new object[]
                                {
                                    meeting.B.AddDays(5d).ToShortDateString(),
                                    meeting.B.ToShortDateString(),
                                    debtorName,
                                    procedure.E,
                                    meetingKind
                                });
                                notifications.A.A(notification);
                            }
                        }
                    }
                    InsertNotifications(notifications, connection);
                }
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.aEs(), ex);
            }
        }

        /// <summary>
        /// Drops procedures of OwnershipType2.E and e before querying; when none remain nothing is
        /// loaded. Loads eyr.g meetings under state A, and the text starts with the meeting date
        /// plus five working days, then the meeting date, debtor.B, procedure.E and the H-dependent
        /// word.
        /// </summary>
        private static void CreateMeetingMinutesReminders(ManagerProcedureDataSet procedures, DebtorTable debtors, Guid userId, DateTime from, DateTime to, IDbConnection connection)
        {
            try
            {
                // The filtered array is used only for the query; procedure lookups below search
                // the full set.
                ManagerProcedureDataSet.ManagerProcedureRow[] selected = procedures.A.Rows.Cast<ManagerProcedureDataSet.ManagerProcedureRow>()
                    .Where(p => p.a != RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.E) && p.a != RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.e))
                    .ToArray();
                if (selected.Any())
                {
                    DataSync.t meetings = LoadAssemblies(selected, userId, from, to, RecordHelper.ApprovalState.A, RecordHelper.eyr.g, connection);
                    if (meetings.A.m > 0)
                    {
                        CreditorRegistry.J notifications = new CreditorRegistry.J();
                        foreach (DataSync.t.CreditorMeetingRow meeting in meetings.A)
                        {
                            ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.A.FirstOrDefault(p => p.IdentifierValue4 == meeting.a);
                            if (procedure != null)
                            {
                                CreditorRegistry.J.esj notification = CreateNotificationRow(notifications, meeting.A, meeting.B, userId, RecordHelper.ApprovalState.A, RecordHelper.eyr.g);
                                DebtorTable.DebtorRow debtor = debtors.A.FirstOrDefault(d => d.A == procedure.B);
                                if (debtor != null)
                                {
                                    string meetingKind = StringTable.aEv();
                                    if (meeting.H == 2)
                                    {
                                        meetingKind = StringTable.WQ();
                                    }
                                    // debtor.B is used directly here, without the initials form
                                    // used for individuals in the other meeting passes.
                                    notification.d = string.Format(StringTable.aEw(), new object[]
                                    {
                                        Calendar.AddDays2(meeting.B, 5).ToShortDateString(),
                                        meeting.B.ToShortDateString(),
                                        debtor.B,
                                        procedure.E,
                                        meetingKind
                                    });
                                    notifications.A.A(notification);
                                }
                            }
                        }
                        InsertNotifications(notifications, connection);
                    }
                }
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.aEs(), ex);
            }
        }

        /// <summary>
        /// Runs only for connections other than Npgsql, and only once AppConfig NextCheckDate is
        /// today or earlier. When no optimisation date is stored, or it is a month or more old, it
        /// either inserts one eyr.I notification with an empty record Guid and the current time, or
        /// resets E and c on the first current one and saves it.
        /// </summary>
        public static void CreateOptimizationReminder(Guid userId, IDbConnection connection)
        {
            if (DbConnectionManager.GetConnectionKind(connection) != DbConnectionManager.ConnectionKind.Npgsql &&
                DateTime.Compare(AppConfig.k().NextCheckDate.Date, DateTime.Now.Date) <= 0)
            {
                DateTime? optimizationDate = AppSettings2.GetOptimizationDate(connection);

                // Example: today month 5 day 10 gives the cutoff month 4 day 10; a stored date on
                // or before it triggers the reminder.
                if (!optimizationDate.HasValue || DateTime.Compare(optimizationDate.Value.Date, DateTime.Now.Date.AddMonths(-1)) <= 0)
                {
                    // The current-notification query decides between inserting a new row and
                    // refreshing the first row it returns.
                    CreditorRegistry.J existing = LoadCurrentNotifications(RecordHelper.ApprovalState.A, RecordHelper.eyr.I, userId, connection);
                    if (!existing.A.Any())
                    {
                        CreditorRegistry.J created = new CreditorRegistry.J();
                        string text = StringTable.aEX();
                        CreditorRegistry.J.esj notification = CreateNotificationRow(created, Guid.Empty, DateTime.Now, userId, RecordHelper.ApprovalState.A, RecordHelper.eyr.I, text);
                        created.A.A(notification);
                        InsertNotifications(created, connection);
                    }
                    else
                    {
                        CreditorRegistry.J.esj notification = existing.A.First();
                        notification.E = false;
                        notification.c = false;
                        // SetModified is allowed only on an Unchanged row, and the edits above
                        // made it Modified. Accepting first keeps the new values; SetModified then
                        // makes Update send the row as an update.
                        existing.AcceptChanges();
                        notification.SetModified();
                        SaveNotifications(existing, connection);
                    }
                }
            }
        }

        /// <summary>
        /// Makes one eyr.a notification per meeting whose H is not 2, with text from the meeting's
        /// F date and time and procedure fields e and E. The procedure found by IdentifierValue4 is
        /// dereferenced without a null check, so each meeting's a must match a procedure in the
        /// set.
        /// </summary>
        private static void AddAssemblyNotifications(DataSync.t meetings, ManagerProcedureDataSet procedures, Guid userId, RecordHelper.ApprovalState state, DateTime nowDate, IDbConnection connection)
        {
            if (meetings.A.m > 0)
            {
                CreditorRegistry.J notifications = new CreditorRegistry.J();
                CreditorRegistry.J existing = null;
                // Under state a, today's state-A eyr.a notifications are loaded first to avoid a
                // second reminder on the same day.
                if (state == RecordHelper.ApprovalState.a)
                {
                    existing = LoadCurrentNotifications(RecordHelper.ApprovalState.A, RecordHelper.eyr.a, userId, connection);
                }
                foreach (DataSync.t.CreditorMeetingRow meeting in meetings.A)
                {
                    if (meeting.H != 2)
                    {
                        CreditorRegistry.J.esj notification = CreateNotificationRow(notifications, meeting.A, meeting.B, userId, state, RecordHelper.eyr.a);
                        ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.A.FirstOrDefault(p => p.IdentifierValue4 == meeting.a);
                        notification.d = string.Format(StringTable.aEx(), new object[]
                        {
                            meeting.F.ToShortDateString(),
                            meeting.F.ToShortTimeString(),
                            procedure.e,
                            procedure.E
                        });
                        // With a loaded list, a meeting is skipped when a notification for the
                        // same record was created on nowDate; n.B is the time NewNotificationRow
                        // stamped.
                        if (existing == null)
                        {
                            notifications.A.A(notification);
                        }
                        else if (existing.A.Rows.Cast<CreditorRegistry.J.esj>().Where(n => n.b == notification.b && DateTime.Compare(n.B.Date, nowDate) == 0).FirstOrDefault() == null)
                        {
                            notifications.A.A(notification);
                        }
                    }
                }
                InsertNotifications(notifications, connection);
            }
        }

        /// <summary>
        /// Builds and immediately inserts a single notification, one transaction per call. Debtor
        /// name is initials for individuals, otherwise B; several templates decline a lower-cased
        /// name into the genitive case.
        /// </summary>
        private static void AddProcedureNotification(ManagerProcedureDataSet.ManagerProcedureRow procedure, DebtorTable.DebtorRow debtor, Guid userId, RecordHelper.ApprovalState state, DateTime date, RecordHelper.eyr kind, IDbConnection connection)
        {
            try
            {
                CreditorRegistry.J notifications = new CreditorRegistry.J();
                CreditorRegistry.J.esj notification = CreateNotificationRow(notifications, procedure.IdentifierValue4, date, userId, state, kind);
                string debtorName;
                if (DebtorRepository.IsIndividualDebtor(debtor))
                {
                    debtorName = TextUtils.FormatNameInitials(debtor.w, debtor.X, debtor.x);
                }
                else
                {
                    debtorName = debtor.B;
                }
                // Only kinds E, F, G, e and f get a text; any other kind leaves d unset on the
                // inserted row.
                switch (kind)
                {
                    case RecordHelper.eyr.E:
                        notification.d = string.Format(StringTable.aEY(), date.ToShortDateString(), TextUtils.DeclinePhrase(procedure.D.ToLower(), OBVEVO.Domain.Declension.Padezh.Genitive), debtorName);
                        break;
                    case RecordHelper.eyr.F:
                        notification.d = string.Format(StringTable.aEy(), new object[]
                        {
                            date.ToShortDateString(),
                            TextUtils.DeclinePhrase(RecordHelper.GetOwnershipName(procedure.a).ToLower(), OBVEVO.Domain.Declension.Padezh.Genitive),
                            debtorName,
                            procedure.E
                        });
                        break;
                    case RecordHelper.eyr.G:
                        notification.d = string.Format(StringTable.aEZ(), new object[]
                        {
                            date.ToShortDateString(),
                            TextUtils.DeclinePhrase(RecordHelper.GetOwnershipName(procedure.a).ToLower(), OBVEVO.Domain.Declension.Padezh.Genitive),
                            debtorName,
                            procedure.E
                        });
                        break;
                    case RecordHelper.eyr.e:
                        notification.d = string.Format(StringTable.aEz(), date.ToShortDateString(), TextUtils.DeclinePhrase(procedure.D.ToLower(), OBVEVO.Domain.Declension.Padezh.Genitive), debtorName);
                        break;
                    case RecordHelper.eyr.f:
                        notification.d = string.Format(StringTable.aeA(), date.ToShortDateString(), debtorName, procedure.E);
                        break;
                }
                notifications.A.A(notification);
                InsertNotifications(notifications, connection);
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.aea(), ex);
            }
        }

        /// <summary>
        /// Inserts one eyr.D notification on its own; the debtor name is formatted as initials from
        /// w, X and x whatever the debtor type.
        /// </summary>
        private static void AddQuarterlyReportNotification(ManagerProcedureDataSet.ManagerProcedureRow procedure, DebtorTable.DebtorRow debtor, Guid userId, RecordHelper.ApprovalState state, DateTime date, IDbConnection connection)
        {
            try
            {
                CreditorRegistry.J notifications = new CreditorRegistry.J();
                CreditorRegistry.J.esj notification = CreateNotificationRow(notifications, procedure.IdentifierValue4, date, userId, state, RecordHelper.eyr.D);
                string debtorName = TextUtils.FormatNameInitials(debtor.w, debtor.X, debtor.x);
                notification.d = string.Format(StringTable.aeB(), date.ToShortDateString(), debtorName, procedure.E);
                notifications.A.A(notification);
                InsertNotifications(notifications, connection);
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.aeb(), ex);
            }
        }

        /// <summary>
        /// For procedures of OwnershipType2.E and e whose base date (DateValue13, or DateValue1
        /// when Column36 is null) is no more than ten days in the past, creates an eyr.E
        /// notification dated ten days after the base. All new rows are inserted together at the
        /// end.
        /// </summary>
        public static void CreatePublicationNotifications(ManagerProcedureDataSet procedures, Guid userId, IDbConnection connection)
        {
            try
            {
                CreditorRegistry.J notifications = new CreditorRegistry.J();
                DateTime now = DateTime.Now;
                foreach (ManagerProcedureDataSet.ManagerProcedureRow procedure in procedures.A)
                {
                    if (procedure.a == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.E) || procedure.a == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.e))
                    {
                        DateTime due;
                        if (procedure.IsColumn36Null())
                        {
                            due = procedure.DateValue1;
                        }
                        else
                        {
                            due = procedure.DateValue13;
                        }
                        // Example: a base 8 days ago passes and gives a due date 2 days from now;
                        // a base 11 days ago is skipped.
                        if (DateTime.Compare(due, now.AddDays(-10d)) >= 0)
                        {
                            // The debtor is loaded by id for each matching procedure and its first
                            // row used; an empty result throws and ends the whole run.
                            DebtorTable.DebtorRow debtor = DebtorRepository.LoadDebtorOnConnection(procedure.B, connection).A[0];
                            due = due.AddDays(10d);
                            // Existing notifications are reloaded for every matching procedure;
                            // rows gathered earlier in this loop are not yet in the database, so
                            // they do not appear in it.
                            CreditorRegistry.J existing = LoadNotifications(RecordHelper.ApprovalState.A, RecordHelper.eyr.E, userId, connection);
                            CreditorRegistry.J.esj notification = CreateNotificationRow(notifications, procedure.IdentifierValue4, due, userId, RecordHelper.ApprovalState.A, RecordHelper.eyr.E);
                            notification.d = string.Format(StringTable.aeC(), due.ToShortDateString(), debtor.B, procedure.E);
                            if (existing.A.f > 0)
                            {
                                if (existing.A.Rows.Cast<CreditorRegistry.J.esj>().FirstOrDefault(n => n.b == procedure.IdentifierValue4 && DateTime.Compare(n.e, due) == 0) == null)
                                {
                                    notifications.A.A(notification);
                                }
                            }
                            else
                            {
                                notifications.A.A(notification);
                            }
                        }
                    }
                }
                InsertNotifications(notifications, connection);
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.aec(), ex);
            }
        }

        /// <summary>
        /// Inserts one eyr.H notification whose text holds the date, debtor.B and procedure.E;
        /// CreatePeriodicReportReminders calls it for each due procedure.
        /// </summary>
        private static void AddMeetingReportNotification(ManagerProcedureDataSet.ManagerProcedureRow procedure, DebtorTable.DebtorRow debtor, Guid userId, RecordHelper.ApprovalState state, DateTime date, IDbConnection connection)
        {
            try
            {
                CreditorRegistry.J notifications = new CreditorRegistry.J();
                CreditorRegistry.J.esj notification = CreateNotificationRow(notifications, procedure.IdentifierValue4, date, userId, state, RecordHelper.eyr.H);
                notification.d = string.Format(StringTable.aeD(), date.ToShortDateString(), debtor.B, procedure.E);
                notifications.A.A(notification);
                InsertNotifications(notifications, connection);
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.aed(), ex);
            }
        }

        /// <summary>
        /// Fills a new row: b is the record id, e the due date, D the user and c false, while a and
        /// F take kind and state. The text d is left to the caller or to the overload below.
        /// </summary>
        private static CreditorRegistry.J.esj CreateNotificationRow(CreditorRegistry.J notifications, Guid recordId, DateTime date, Guid userId, RecordHelper.ApprovalState state, RecordHelper.eyr kind)
        {
            CreditorRegistry.J.esj row = NewNotificationRow(notifications);
            // checked casts: an enum value outside the short range throws OverflowException
            // instead of wrapping around.
            row.a = checked((short)kind);
            row.b = recordId;
            row.e = date;
            row.D = userId;
            row.c = false;
            row.F = checked((short)state);
            return row;
        }

        /// <summary>
        /// Same as the overload above, then sets d to the given text.
        /// </summary>
        private static CreditorRegistry.J.esj CreateNotificationRow(CreditorRegistry.J notifications, Guid recordId, DateTime date, Guid userId, RecordHelper.ApprovalState state, RecordHelper.eyr kind, string text)
        {
            CreditorRegistry.J.esj row = CreateNotificationRow(notifications, recordId, date, userId, state, kind);
            row.d = text;
            return row;
        }

        /// <summary>
        /// One notification per action, with a set to 1, b the action's b, e its date O, and C the
        /// values A, B and a formatted and joined. The text says how far away the action is: 0 and
        /// 1 days use fixed texts, others a count with a noun declined for that count.
        /// </summary>
        private static void AddActionNotifications(CreditorRegistry.M actions, Guid userId, RecordHelper.ApprovalState state, IDbConnection connection)
        {
            try
            {
                if (actions.A.S > 0)
                {
                    CreditorRegistry.J notifications = new CreditorRegistry.J();
                    CreditorRegistry.J existing = null;
                    // Under state a, today's state-A eyr.A notifications are loaded first for the
                    // duplicate check below.
                    if (state == RecordHelper.ApprovalState.a)
                    {
                        existing = LoadCurrentNotifications(RecordHelper.ApprovalState.A, RecordHelper.eyr.A, userId, connection);
                    }
                    foreach (CreditorRegistry.M.eth action in actions.A)
                    {
                        CreditorRegistry.J.esj notification = NewNotificationRow(notifications);
                        notification.a = 1;
                        notification.b = action.b;
                        notification.e = action.O;
                        // All three keys use the same StringTable format; the joined text is
                        // trimmed before it is stored in C.
                        string[] keys = new string[3];
                        keys[0] = action.A.ToString(StringTable.aee());
                        keys[1] = action.B.ToString(StringTable.aee());
                        keys[2] = action.a.ToString(StringTable.aee());
                        notification.C = string.Join(StringTable.aeE(), keys).Trim();
                        notification.D = userId;
                        notification.c = false;
                        notification.F = checked((short)state);
                        string when = string.Empty;
                        // Days are counted between dates only: an action at 23:00 tomorrow seen at
                        // 08:00 today gives 1.
                        int days = action.O.Date.Subtract(DateTime.Now.Date).Days;
                        if (days == 0)
                        {
                            when = StringTable.aeF();
                        }
                        else if (days == 1)
                        {
                            when = StringTable.aef();
                        }
                        else
                        {
                            // For 3 days the count and the noun declined for 3 are formatted
                            // together; a past action gives a negative count here.
                            when = string.Format(StringTable.aeG(), days, RecordHelper.DeclineByCount(days, StringTable.CachedString975()));
                        }
                        string actionText = string.Format(StringTable.aeg(), action.F, action.d, action.e);
                        notification.d = string.Format(StringTable.aeH(), when, actionText);
                        // With a loaded list, an action is skipped when a notification for the
                        // same record was created today and already contains this action's text.
                        if (existing == null)
                        {
                            notifications.A.A(notification);
                        }
                        else if (existing.A.Rows.Cast<CreditorRegistry.J.esj>().FirstOrDefault(n => n.b == notification.b && DateTime.Compare(n.B.Date, DateTime.Now.Date) == 0 && n.d.Contains(actionText)) == null)
                        {
                            notifications.A.A(notification);
                        }
                    }
                    InsertNotifications(notifications, connection);
                }
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.aeh(), ex);
            }
        }

        /// <summary>
        /// Returns an empty string when the user has no notifications of this state and kind, so
        /// callers append nothing. Otherwise it returns a clause that opens with StringTable text,
        /// the given column and another text, lists each notification's b Guid as text and ends
        /// with a closing text. The load makes every call a database read.
        /// </summary>
        private static string BuildExclusionFilter(RecordHelper.eyr kind, Guid userId, string column, RecordHelper.ApprovalState state, IDbConnection connection)
        {
            StringBuilder filter = new StringBuilder();
            CreditorRegistry.J notifications = LoadNotifications(state, kind, userId, connection);
            if (notifications.A.f > 0)
            {
                filter.Append(StringTable.CachedString772()).Append(column).Append(StringTable.aeI());
                int count = 0;
                foreach (CreditorRegistry.J.esj notification in notifications.A)
                {
                    count++;
                    // For connections other than OleDb, two substrings of each Guid text are
                    // replaced before it is appended.
                    if (DbConnectionManager.GetConnectionKind(connection) == DbConnectionManager.ConnectionKind.OleDb)
                    {
                        filter.Append(CommonHelpers.GuidToText(notification.b));
                    }
                    else
                    {
                        filter.Append(CommonHelpers.GuidToText(notification.b).Replace(StringTable.rZ(), StringTable.Kn()).Replace(StringTable.Lp(), StringTable.Kn()));
                    }
                    // Compared with notifications.A.f so no separator follows the last entry.
                    if (count < notifications.A.f)
                    {
                        filter.Append(StringTable.LocalText487());
                    }
                }
                filter.Append(StringTable.aB());
            }
            return filter.ToString();
        }

        /// <summary>
        /// Converts the set's rows to an array and delegates to the array overload.
        /// </summary>
        private static string BuildProcedureFilter(ManagerProcedureDataSet procedures, IDbConnection connection, string prefix = "")
        {
            return BuildProcedureFilter(procedures.A.ToArray(), connection, prefix);
        }

        /// <summary>
        /// Builds a clause listing IdentifierValue4 of each procedure, text-formatted per provider
        /// as in BuildExclusionFilter. Unlike that method it returns its opening and closing texts
        /// even when no procedure is given.
        /// </summary>
        private static string BuildProcedureFilter(ManagerProcedureDataSet.ManagerProcedureRow[] procedures, IDbConnection connection, string prefix = "")
        {
            StringBuilder filter = new StringBuilder();
            filter.Append(StringTable.CachedString772());
            // A non-empty prefix goes right after the opening text, followed by a StringTable
            // joiner; an empty prefix adds neither.
            if (!string.Equals(prefix, string.Empty))
            {
                filter.Append(prefix).Append(StringTable.BJ());
            }
            filter.Append(StringTable.aei());
            int count = 0;
            foreach (ManagerProcedureDataSet.ManagerProcedureRow procedure in procedures)
            {
                count++;
                if (DbConnectionManager.GetConnectionKind(connection) == DbConnectionManager.ConnectionKind.OleDb)
                {
                    filter.Append(CommonHelpers.GuidToText(procedure.IdentifierValue4));
                }
                else
                {
                    filter.Append(CommonHelpers.GuidToText(procedure.IdentifierValue4).Replace(StringTable.rZ(), StringTable.Kn()).Replace(StringTable.Lp(), StringTable.Kn()));
                }
                // Count() on an array is its Length; with three procedures separators follow only
                // the first and second.
                if (count < procedures.Count())
                {
                    filter.Append(StringTable.LocalText487());
                }
            }
            filter.Append(StringTable.aB());
            return filter.ToString();
        }

        /// <summary>
        /// Signature of NewsUpdated subscribers; they receive the shared LoadedNews list itself, so
        /// changes they make to it are seen by later events.
        /// </summary>
        public delegate void NewsUpdatedHandler(List<CreditorRegistry.e.eqz> items);
    }
}
