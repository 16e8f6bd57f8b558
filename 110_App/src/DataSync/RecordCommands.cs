/*
 * Static data access for entry records kept in a QueryResult. Reads build a ManagerAdapter2 on the
 * shared DbConnectionManager.Connection or on a caller's connection, choose one of its commands as
 * the data adapter's select command, add named parameters through DbAdapterHelper, and fill a new
 * QueryResult. Most writes run in a ReadCommitted transaction. Methods that begin their own
 * transaction also commit it or roll it back. UpdateInTransaction, UpdateLabel and SetLabel with a
 * transaction leave commit and rollback to the caller. The compound writes (InsertWithTags,
 * UpdateTags) run InsertInTransaction or UpdateInTransaction and a LinkRepository call inside one
 * transaction, so both steps succeed or fail together. Failures are rethrown as
 * DataAccessException with a method-specific message.
 */
using System;
using System.Data;
using System.Runtime.CompilerServices;

using AmaCore;
using App.Data;
using App.Data4;
using AppointmentSync;
using CreditorRegistry;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace DataSync
{
    /// <summary>
    /// Exposed to COM. Every member except the empty constructor is static, so the class holds no
    /// per-instance state.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class RecordCommands
    {
        /// <summary>
        /// Named logger that records each inserted entry. It is protected static, so derived
        /// classes share the same instance.
        /// </summary>
        protected static log4net.ILog Logger = log4net.LogManager.GetLogger("Apps_Console.DS_App");
        /// <summary>
        /// Message for LoadByName's wrapping exception. MatchesName recognises that failure by
        /// comparing exception text with this exact value, so the two must stay in step.
        /// </summary>
        private static readonly string listErrorMessage;
        /// <summary>
        /// Receives the warning that LoadByIdFull writes on every call.
        /// </summary>
        private static readonly log4net.ILog log;

        /// <summary>
        /// Sets both readonly fields once, before any static method can use them.
        /// </summary>
        static RecordCommands()
        {
            RecordCommands.listErrorMessage = "ошибка в методе GetList Apps_Console.DS_App";
            RecordCommands.log = LogFactory.A();
        }

        public RecordCommands()
        {
        }

        /// <summary>
        /// Inserts the Added rows of queryResult.A in a new transaction on the shared connection
        /// and returns the id that InsertInTransaction reports. The transaction is begun before the
        /// try, so a failure to begin escapes unwrapped; any later failure rolls back and is
        /// wrapped.
        /// </summary>
        public static Guid InsertEntry(QueryResult queryResult)
        {
            IDbTransaction idbTransaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
            Guid guid;
            try
            {
                guid = RecordCommands.InsertInTransaction(queryResult, idbTransaction);
                idbTransaction.Commit();
            }
            catch (Exception exception1)
            {
                Exception exception = exception1;
                ProjectData.SetProjectError(exception1);
                idbTransaction.Rollback();
                throw new DataAccessException("Ошибка в методе Insert Apps_Console.DS_App", exception);
            }

            return guid;
        }

        /// <summary>
        /// The returned row already carries a fresh Guid in A, so its id is known before any insert
        /// runs and can be used to link other data.
        /// </summary>
        public static QueryResult.EntryRow CreateEntryRow(QueryResult queryResult)
        {
            var row = queryResult.A.M();
            row.A = Guid.NewGuid();
            return row;
        }

        /// <summary>
        /// Inserts within the caller's transaction and does no commit or rollback. The adapter is
        /// built on transaction.Connection, so the insert runs on the connection that owns the
        /// transaction. At least one Added row is required: with none, GetChanges returns null and
        /// the row access throws. With several Added rows, all are sent, but only the first row's
        /// id is returned and logged.
        /// </summary>
        private static Guid InsertInTransaction(QueryResult queryResult, IDbTransaction transaction)
        {
            IDbConnection connection = transaction.Connection;
            ManagerAdapter2 adapter = new ManagerAdapter2(ref connection);
            // GetChanges returns a copy holding only the Added rows. The update below works on
            // that copy, not on the caller's table.
            DataTable changes = queryResult.A.GetChanges(DataRowState.Added);
            var added = (QueryResult.EntryRow)changes.Rows[0];
            adapter.Transaction = transaction;
            adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
            DbAdapterHelper.UpdateTable(adapter.DataAdapter, changes);
            // The id is read again from the caller's table rather than from the copy. Row 0 of its
            // Added changes is the same first row that was sent above.
            var insertedRow = (QueryResult.EntryRow)queryResult.A.GetChanges(DataRowState.Added).Rows[0];
            var guid = insertedRow.A;
            RecordCommands.Logger.InfoFormat("Add App: {0}, AppCode: {1}", added.B, added.C);
            return guid;
        }

        /// <summary>
        /// Same insert as InsertEntry, followed by LinkRepository.RemoveLinks for the new id. Both
        /// run in one transaction, so the link change is undone if the insert fails, and the
        /// reverse.
        /// </summary>
        public static Guid InsertWithTags(QueryResult queryResult, TagSet tags)
        {
            IDbTransaction idbTransaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
            Guid guid;
            try
            {
                guid = RecordCommands.InsertInTransaction(queryResult, idbTransaction);
                LinkRepository.RemoveLinks(tags, guid, idbTransaction);
                idbTransaction.Commit();
            }
            catch (Exception exception1)
            {
                Exception exception = exception1;
                ProjectData.SetProjectError(exception1);
                idbTransaction.Rollback();
                throw new DataAccessException("Ошибка в методе Insert Apps_Console.DS_App", exception);
            }

            return guid;
        }

        /// <summary>
        /// ResolveConnection picks the connection when none is passed. The transaction is begun
        /// inside the try, so it can still be null in the catch; the null check keeps the rollback
        /// from throwing and hiding the real error.
        /// </summary>
        public static void UpdateEntry(QueryResult queryResult, IDbConnection connection = null)
        {
            IDbTransaction idbTransaction = null;
            IDbConnection activeConnection = RecordHelper.ResolveConnection(connection, null);

            try
            {
                idbTransaction = activeConnection.BeginTransaction(IsolationLevel.ReadCommitted);
                RecordCommands.UpdateInTransaction(queryResult, idbTransaction, null);
                idbTransaction.Commit();
            }
            catch (Exception exception1)
            {
                Exception exception = exception1;
                ProjectData.SetProjectError(exception1);
                if (idbTransaction != null)
                {
                    idbTransaction.Rollback();
                }

                throw new DataAccessException("Ошибка в методе Update Apps_Console.DS_App", exception);
            }
        }

        /// <summary>
        /// Sends only the Modified rows of queryResult.A, using the caller's transaction. Added and
        /// Deleted rows are ignored here. It neither commits nor rolls back; it only wraps the
        /// error, leaving the caller to decide.
        /// </summary>
        public static void UpdateInTransaction(QueryResult queryResult, IDbTransaction transaction, IDbConnection connection = null)
        {
            IDbConnection activeConnection = RecordHelper.ResolveConnection(connection, transaction);

            try
            {
                ManagerAdapter2 adapter = new ManagerAdapter2(ref activeConnection);
                adapter.Transaction = transaction;
                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                DataTable modified = queryResult.A.GetChanges(DataRowState.Modified);
                // GetChanges yields null when no row is modified, so an unchanged table is a
                // silent no-op.
                if (modified != null)
                {
                    adapter.DataAdapter.Update(modified);
                }
            }
            catch (Exception exception1)
            {
                Exception exception = exception1;
                ProjectData.SetProjectError(exception1);
                throw new DataAccessException("Ошибка в методе Update Apps_Console.DS_App", exception);
            }
        }

        /// <summary>
        /// Updates the modified rows, then syncs links between the old and new tag sets for the id
        /// in queryResult.A[0].A, all in one transaction. The table needs at least one row, or the
        /// indexer throws and everything rolls back.
        /// </summary>
        public static void UpdateTags(QueryResult queryResult, TagSet tags, TagSet newTags)
        {
            IDbTransaction idbTransaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
            try
            {
                RecordCommands.UpdateInTransaction(queryResult, idbTransaction, null);
                LinkRepository.SyncLinks(tags, newTags, queryResult.A[0].A, idbTransaction);
                idbTransaction.Commit();
            }
            catch (Exception exception1)
            {
                Exception exception = exception1;
                ProjectData.SetProjectError(exception1);
                idbTransaction.Rollback();
                throw new DataAccessException("Ошибка в методе Update Apps_Console.DS_App", exception);
            }
        }

        /// <summary>
        /// Runs updateSchedulerOptions with the title and app id on the shared connection. If a
        /// transaction is passed, the command joins it and the caller commits. Otherwise the
        /// command runs with no transaction from this method.
        /// </summary>
        public static void SetLabel(Guid appId, string title, IDbTransaction transaction = null)
        {
            ManagerAdapter2 adapter = null;
            try
            {
                adapter = new ManagerAdapter2(ref DbConnectionManager.Connection);
                DbAdapterHelper.AddValueParameter(adapter.updateSchedulerOptions, "p_title", title);
                DbAdapterHelper.AddValueParameter(adapter.updateSchedulerOptions, "p_app_id", appId);

                if (transaction != null)
                    adapter.updateSchedulerOptions.Transaction = transaction;

                adapter.updateSchedulerOptions.ExecuteNonQuery();
            }
            catch (Exception exception1)
            {
                Exception exception = exception1;
                ProjectData.SetProjectError(exception1);
                throw new DataAccessException("Ошибка в методе UpdateTitle Apps_Console.DS_App", exception);
            }
        }

        /// <summary>
        /// Writes entryDate to p_ver_date for the given app in a transaction it begins and commits
        /// itself. A null connection falls back to the shared one.
        /// </summary>
        public static void SetEntryDate(DateTime entryDate, Guid appId, IDbConnection connection = null)
        {
            if (connection == null)
            {
                connection = DbConnectionManager.Connection;
            }

            ManagerAdapter2 adapter = null;
            try
            {
                adapter = new ManagerAdapter2(ref connection);
                // The parameter is first created as a sized DateTime with a placeholder. Its real
                // value is set in the next step.
                DbAdapterHelper.AddSizedParameter(adapter.updateDataExchangeFinish, "p_ver_date", DbType.DateTime, 0, "00:00:00");
                // Parameters["p_ver_date"] is typed as object, so Value is assigned through VB
                // late binding rather than a typed property.
                NewLateBinding.LateSetComplex(adapter.updateDataExchangeFinish.Parameters["p_ver_date"], null, "Value", new object[] { entryDate }, null, null, false, true);
                DbAdapterHelper.AddValueParameter(adapter.updateDataExchangeFinish, "p_app_id", appId);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.updateDataExchangeFinish.Transaction = adapter.Transaction;
                adapter.updateDataExchangeFinish.ExecuteNonQuery();
                adapter.Transaction.Commit();
            }
            catch (Exception exception1)
            {
                Exception exception = exception1;
                ProjectData.SetProjectError(exception1);
                if (adapter.Transaction != null)
                {
                    adapter.Transaction.Rollback();
                }

                throw new DataAccessException("Ошибка в методе UpdateVerDate Apps_Console.DS_App", exception);
            }
        }

        /// <summary>
        /// Wraps UpdateLabel in its own transaction on the shared connection, committing on success
        /// and rolling back on any error.
        /// </summary>
        public static void SetEntryText(Guid appId, string lastUpdate)
        {
            IDbTransaction idbTransaction = null;
            try
            {
                idbTransaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                RecordCommands.UpdateLabel(appId, lastUpdate, idbTransaction);
                idbTransaction.Commit();
            }
            catch (Exception exception1)
            {
                Exception exception = exception1;
                ProjectData.SetProjectError(exception1);
                if (idbTransaction != null)
                {
                    idbTransaction.Rollback();
                }

                throw new DataAccessException("Ошибка в методе UpdateLastUpdate Apps_Console.DS_App", exception);
            }
        }

        /// <summary>
        /// First loads the entry inside the given transaction. If no row exists, it returns without
        /// writing or raising anything. Otherwise it swaps the data adapter's UpdateCommand for
        /// updateDataExchangeOptions and runs it directly with the text and the app id. Commit is
        /// left to the caller.
        /// </summary>
        public static void UpdateLabel(Guid appId, string lastUpdate, IDbTransaction transaction)
        {
            // This lookup sits outside the try, so its own DataAccessException reaches the caller
            // as is.
            if (RecordCommands.LoadByIdWithTransaction(appId, transaction).A.Rows.Count != 0)
            {
                ManagerAdapter2 adapter = null;
                try
                {
                    adapter = new ManagerAdapter2(ref DbConnectionManager.Connection);
                    adapter.DataAdapter.UpdateCommand = adapter.updateDataExchangeOptions;
                    adapter.DataAdapter.UpdateCommand.Transaction = transaction;
                    DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, "p_last_update", lastUpdate);
                    DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, "p_app_id", RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(appId)));
                    adapter.DataAdapter.UpdateCommand.ExecuteNonQuery();
                }
                catch (Exception exception1)
                {
                    Exception exception = exception1;
                    ProjectData.SetProjectError(exception1);
                    throw new DataAccessException("Ошибка в методе UpdateLastUpdate Apps_Console.DS_App", exception);
                }
            }
        }

        /// <summary>
        /// Deletes one record by binding documentId to p_appdoc_id on the adapter's DeleteCommand,
        /// inside a transaction it begins and commits.
        /// </summary>
        public static void DeleteEntry(Guid documentId)
        {
            ManagerAdapter2 adapter = null;
            try
            {
                adapter = new ManagerAdapter2(ref DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                ((AdapterBase)adapter).DeleteCommand.Transaction = adapter.Transaction;
                DbAdapterHelper.AddValueParameter(((AdapterBase)adapter).DeleteCommand, "p_appdoc_id", documentId);
                ((AdapterBase)adapter).DeleteCommand.ExecuteNonQuery();
                adapter.Transaction.Commit();
            }
            catch (Exception exception1)
            {
                Exception exception = exception1;
                ProjectData.SetProjectError(exception1);
                adapter.Transaction.Rollback();
                throw new DataAccessException("Ошибка в методе DeleteAppDocument Apps_Console.DS_App", exception);
            }
        }

        /// <summary>
        /// Fills a new QueryResult from SecondaryCommand with no parameters. A null connection
        /// falls back to the shared one.
        /// </summary>
        public static QueryResult LoadAll(IDbConnection connection = null)
        {
            if (connection == null)
            {
                connection = DbConnectionManager.Connection;
            }

            try
            {
                ManagerAdapter2 adapter = new ManagerAdapter2(ref connection);
                QueryResult queryResult = new QueryResult();
                adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
                adapter.DataAdapter.Fill(queryResult);
                return queryResult;
            }
            catch (Exception exception1)
            {
                Exception exception = exception1;
                ProjectData.SetProjectError(exception1);
                throw new DataAccessException("Ошибка в методе GetList Apps_Console.DS_App", exception);
            }
        }


        /// <summary>
        /// Loads by id on the shared connection with no transaction.
        /// </summary>
        public static QueryResult LoadById(Guid appId)
        {
            return RecordCommands.LoadByIdFull(appId, null, null);
        }

        /// <summary>
        /// Loads by id on the caller's connection with no transaction.
        /// </summary>
        public static QueryResult LoadByIdOnConnectionOnly(Guid appId, IDbConnection connection)
        {
            return RecordCommands.LoadByIdFull(appId, connection, null);
        }

        /// <summary>
        /// Loads by id inside the given transaction, so rows written earlier in it are visible.
        /// </summary>
        public static QueryResult LoadByIdWithTransaction(Guid appId, IDbTransaction transaction)
        {
            return RecordCommands.LoadByIdFull(appId, null, transaction);
        }

        /// <summary>
        /// Common path for the three LoadById overloads. It logs a deprecation warning on every
        /// call, whichever overload is used. ResolveConnection picks the connection from the
        /// arguments. When no row matches, it returns an empty QueryResult rather than failing.
        /// </summary>
        public static QueryResult LoadByIdFull(Guid appId, IDbConnection connection, IDbTransaction transaction)
        {
            log.WarnFormat("Устаревший метод System_Console.{0}: использовать GetListByItemIdExt для получения списка", typeof(RecordCommands).Name);
            IDbConnection activeConnection = RecordHelper.ResolveConnection(connection, transaction);

            try
            {
                ManagerAdapter2 adapter = new ManagerAdapter2(ref activeConnection);
                QueryResult queryResult = new QueryResult();
                // The transaction must be on the select command before Fill; a command enlisted in
                // no transaction cannot run on a connection that has one open.
                if (transaction != null)
                {
                    ((AdapterBase)adapter).SelectCommand.Transaction = transaction;
                }

                adapter.DataAdapter.SelectCommand = ((AdapterBase)adapter).SelectCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, "p_app_id", appId);

                adapter.DataAdapter.Fill(queryResult);
                return queryResult;
            }
            catch (Exception exception1)
            {
                Exception exception = exception1;
                ProjectData.SetProjectError(exception1);
                throw new DataAccessException("ошибка в методе GetList Apps_Console.DS_App", exception);
            }
        }


        /// <summary>
        /// Fills rows for an org id. The Guid goes through RecordHelper.ToDbValue before binding.
        /// </summary>
        public static QueryResult LoadChildren(Guid orgId)
        {
            try
            {
                ManagerAdapter2 adapter = new ManagerAdapter2(ref DbConnectionManager.Connection);
                QueryResult queryResult = new QueryResult();
                adapter.DataAdapter.SelectCommand = adapter.SelectCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, "p_org_id", RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(orgId)));
                adapter.DataAdapter.Fill(queryResult);
                return queryResult;
            }
            catch (Exception exception1)
            {
                Exception exception = exception1;
                ProjectData.SetProjectError(exception1);
                throw new DataAccessException("Ошибка в методе GetListByOrgId Apps_Console.DS_App", exception);
            }
        }

        /// <summary>
        /// Uses the adapter's UpdateCommand as the select command, then converts C to d in every
        /// loaded row through ResolveStatus.
        /// </summary>
        public static QueryResult LoadAllAndResolve()
        {
            try
            {
                ManagerAdapter2 adapter = new ManagerAdapter2(ref DbConnectionManager.Connection);
                QueryResult queryResult = new QueryResult();
                adapter.DataAdapter.SelectCommand = adapter.UpdateCommand;
                adapter.DataAdapter.Fill(queryResult);
                RecordCommands.ResolveStatus(queryResult);
                return queryResult;
            }
            catch (Exception exception1)
            {
                Exception exception = exception1;
                ProjectData.SetProjectError(exception1);
                throw new DataAccessException("Ошибка в методе GetListPublic Apps_Console.DS_App", exception);
            }
        }

        /// <summary>
        /// Sets the p_is_public value for an app. When the caller passes a transaction, this method
        /// only joins it. Otherwise it begins one, commits it, and rolls it back on failure. It
        /// never commits or rolls back a transaction it did not create.
        /// </summary>
        public static void SetFlag(Guid appId, bool isPublic, IDbTransaction transaction = null)
        {
            ManagerAdapter2 adapter = null;
            try
            {
                adapter = new ManagerAdapter2(ref DbConnectionManager.Connection);

                if (transaction == null)
                {
                    adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    adapter.Transaction = transaction;
                }

                IDbCommand command = adapter.setOpenCreateFormClaimCurCommand;
                command.Transaction = adapter.Transaction;
                DbAdapterHelper.AddValueParameter(command, "p_is_public", RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(isPublic)));
                DbAdapterHelper.AddValueParameter(command, "p_app_id", RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(appId)));
                command.ExecuteNonQuery();

                if (transaction == null)
                {
                    adapter.Transaction.Commit();
                }
            }
            catch (Exception exception1)
            {
                Exception exception = exception1;
                ProjectData.SetProjectError(exception1);

                if (transaction == null)
                {
                    adapter.Transaction?.Rollback();
                }

                throw new DataAccessException("Ошибка в методе Update Apps_Console.DS_App", exception);
            }
        }

        /// <summary>
        /// Fills from the adapter's DeleteCommand used as the select command, then applies
        /// ResolveStatus to every row.
        /// </summary>
        public static QueryResult LoadAllSorted()
        {
            try
            {
                ManagerAdapter2 adapter = new ManagerAdapter2(ref DbConnectionManager.Connection);
                QueryResult queryResult = new QueryResult();
                adapter.DataAdapter.SelectCommand = adapter.DeleteCommand;
                adapter.DataAdapter.Fill(queryResult);
                RecordCommands.ResolveStatus(queryResult);
                return queryResult;
            }
            catch (Exception exception1)
            {
                Exception exception = exception1;
                ProjectData.SetProjectError(exception1);
                throw new DataAccessException("Ошибка в методе GetList Apps_Console.DS_App", exception);
            }
        }

        /// <summary>
        /// Fills rows whose p_app_code matches, using the adapter's InsertCommand as the select
        /// command. The wrapping message is listErrorMessage, which MatchesName relies on.
        /// </summary>
        public static QueryResult LoadByName(string appCode)
        {
            try
            {
                ManagerAdapter2 adapter = new ManagerAdapter2(ref DbConnectionManager.Connection);
                QueryResult queryResult = new QueryResult();
                adapter.DataAdapter.SelectCommand = adapter.InsertCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, "p_app_code", appCode);
                adapter.DataAdapter.Fill(queryResult);
                return queryResult;
            }
            catch (Exception exception1)
            {
                Exception exception = exception1;
                ProjectData.SetProjectError(exception1);
                throw new DataAccessException(RecordCommands.listErrorMessage, exception);
            }
        }

        /// <summary>
        /// Returns true when any row with this code has an A other than appId. For example, rows
        /// [appId] give false and rows [appId, X] give true. No rows gives false. Load errors
        /// propagate.
        /// </summary>
        public static Boolean HasOtherValue(string appCode, Guid appId)
        {
            foreach (QueryResult.EntryRow row in LoadByName(appCode).A)
            {
                if (row.A != appId)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Overwrites d in every row with GetUserRoleCode of C, after casting C to int and then to
        /// RecordHelper.UserRole.
        /// </summary>
        public static void ResolveStatus(QueryResult queryResult)
        {
            foreach (QueryResult.EntryRow row in queryResult.A)
                row.d = RecordHelper.GetUserRoleCode((RecordHelper.UserRole)(int)row.C);
        }

        /// <summary>
        /// Runs caller-supplied SQL with p_app_id bound, inside a transaction it begins and
        /// commits. It returns true only for one exact scalar result.
        /// </summary>
        public static Boolean ExecuteScalarFlag(Guid appId, string commandText)
        {
            ManagerAdapter2 adapter = null;

            try
            {
                adapter = new ManagerAdapter2(ref DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);

                IDbCommand command = adapter.Connection.CreateCommand();

                command.CommandText = commandText;

                command.Transaction = adapter.Transaction;

                DbAdapterHelper.AddValueParameter(command, "p_app_id", appId);

                object ret = command.ExecuteScalar();

                adapter.Transaction.Commit();

                // Only a boxed short equal to -1 counts. For example, (short)-1 gives true, while
                // int -1, 0, null or DBNull give false.
                return ret is short && Conversions.ToShort(ret) == -1;
            }
            catch (Exception exception1)
            {
                Exception exception = exception1;
                ProjectData.SetProjectError(exception1);
                adapter.Transaction.Rollback();
                throw new DataAccessException("Ошибка в методе GetListForDrafts Apps_Console.DS_App", exception);
            }
        }

        /// <summary>
        /// Deletes the core_user_sett rows for the given user and app, one statement per code in
        /// ChangeTracker.Names, all in one transaction. The two id parameters are bound once; each
        /// pass only changes CommandText, so both stay attached. An empty Names array commits with
        /// no deletes.
        /// </summary>
        public static void ReplaceTags(Guid appId, Guid userId)
        {
            ManagerAdapter2 adapter = null;

            try
            {
                string[] codes;
                string sqlFormat;
                int i;

                adapter = new ManagerAdapter2(ref DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);

                IDbCommand command = adapter.Connection.CreateCommand();
                command.Transaction = adapter.Transaction;
                DbAdapterHelper.AddValueParameter(command, "p_user_id", userId);
                DbAdapterHelper.AddValueParameter(command, "p_app_id", appId);

                // Delete from core_user_sett
                sqlFormat = "delete from core_user_sett where code = '{0}' and user_id = :p_user_id and app_id = :p_app_id";
                codes = ChangeTracker.Names;
                for (i = 0; i < codes.Length; i = unchecked(i + 1))
                {
                    var code = codes[i];
                    // The code is placed inside the quoted literal by string.Format, while the
                    // user and app ids stay bound parameters.
                    command.CommandText = string.Format(sqlFormat, code);
                    command.ExecuteNonQuery();
                }

                adapter.Transaction.Commit();
            }
            catch (Exception exception1)
            {
                Exception exception = exception1;
                ProjectData.SetProjectError(exception1);
                adapter.Transaction.Rollback();
                throw new DataAccessException("Ошибка в методе DeleteCoreUserSetting Apps_Console.DS_App", exception);
            }
        }

        /// <summary>
        /// Compares code with the app_code column of the first row found for appCode, using VB
        /// binary comparison, so case matters. No matching row gives false.
        /// </summary>
        public static Boolean MatchesName(string appCode, string code)
        {
            try
            {
                var queryResult = LoadByName(appCode);

                if (queryResult.A.Rows.Count == 0)
                {
                    return false;
                }

                QueryResult.EntryRow row = queryResult.A[0];
                return Operators.CompareString(code, RecordHelper.GetRowString(row, "app_code", RecordHelper.FieldDefault.Empty), false) == 0;
            }
            catch (DataAccessException exception) when (Operators.CompareString(exception.Message, RecordCommands.listErrorMessage, false) == 0)
            {
                // Only the failure carrying LoadByName's message is turned into false. Any other
                // exception propagates. ClearProjectError resets the VB error state that
                // SetProjectError set.
                ProjectData.ClearProjectError();
                return false;
            }
        }
    }
}
