/*
 * Reads and writes two related tables through the shared DbConnectionManager.Connection.
 * ProcessRepository handles ActionSet rows through ProcedureAdapter, and ActionRepository handles
 * ReportDataSet rows (a mark tying a process id to an action id, with done flag and dates) through
 * ManagerProcedureAdapter. Each write here opens its own ReadCommitted transaction, commits on
 * success, rolls back on failure and rethrows as DataAccessException with a StringTable message
 * and the original as inner exception. InsertProcess links the two: it inserts the new ActionSet
 * row and the ReportDataSet rows built by FillActionRow in one transaction. RecordAction and
 * SaveAction toggle a single mark by looking it up with FindAction, then inserting or updating it.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.CompilerServices;
using System.Data.OleDb;
using System.Collections.Generic;
using log4net;
using System.Web;
using GARTARO.Domain;
using AmaCore;
using App.Data4;
using App.Data2;
using App.CreditorDemands;
using App.Resources;
using DataSync;
using CreditorRegistry;
using Xceed.Chart.Core;

namespace AppointmentSync
{
    /// <summary>
    /// Holds no instance state; every member is static and the public constructor does nothing.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ProcessRepository
    {
        /// <summary>
        /// Default numbering gives Pending 0, Active 1 and Completed 2, the same codes
        /// GetStatusText tests on the row's Status.
        /// </summary>
        public enum ProcessStatus
        {
            Pending,
            Active,
            Completed
        }

        /// <summary>
        /// One logger shared by all static methods; in this class only GetById writes to it.
        /// </summary>
        private static ILog log = LogFactory.GetLogger();

        public ProcessRepository()
        {
        }

        /// <summary>
        /// Fills a new ActionSet from the adapter's SecondaryCommand with no parameters; an empty
        /// result gives an empty set, not null.
        /// </summary>
        public static ActionSet GetAll()
        {
            try
            {
                ProcedureAdapter adapter = new ProcedureAdapter(ref DbConnectionManager.Connection);
                ActionSet ActionDataDs = new ActionSet();

                // Fill always runs DataAdapter.SelectCommand, so the wanted command must be
                // assigned to it before Fill.
                adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
                adapter.DataAdapter.Fill(ActionDataDs);

                return ActionDataDs;
            }
            catch (Exception ex)
            {
                // Records the exception in the Visual Basic runtime's Err state before it is
                // rethrown wrapped; every catch in this file repeats this step.
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                throw new DataAccessException(StringTable.ProcessLoadError(), e);
            }
        }

        /// <summary>
        /// Logs a warning on every call, then fills with SelectCommand filtered by
        /// ProcessIdParameter, not the ProcessKeyParameter used by the two transaction variants
        /// below.
        /// </summary>
        public static ActionSet GetById(Guid SendRequestID)
        {
            log.WarnFormat(StringTable.MethodCallWarningFormat(), typeof(RecordRepository).Name);
            try
            {
                ProcedureAdapter adapter = new ProcedureAdapter(ref DbConnectionManager.Connection);
                ActionSet ActionDataDs = new ActionSet();

                adapter.DataAdapter.SelectCommand = ((AdapterBase)adapter).SelectCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.ProcessIdParameter(), RecordHelper.ToDbValue(SendRequestID));
                adapter.DataAdapter.Fill(ActionDataDs);

                return ActionDataDs;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                throw new DataAccessException(StringTable.ProcessLoadByIdError(), e);
            }
        }

        /// <summary>
        /// Same lookup as GetByIdInTransaction, but it enlists the command in whatever transaction
        /// the adapter holds after construction and never rolls anything back.
        /// </summary>
        public static ActionSet GetByIdWithTransaction(Guid SendRequestID)
        {
            try
            {
                ProcedureAdapter adapter = new ProcedureAdapter(ref DbConnectionManager.Connection);
                ActionSet ActionDataDs = new ActionSet();

                adapter.DataAdapter.SelectCommand = adapter.SelectCommand;
                // Providers such as SqlClient reject a command on a connection with an open local
                // transaction unless the command's Transaction is set to it.
                adapter.DataAdapter.SelectCommand.Transaction = adapter.Transaction;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.ProcessKeyParameter(), RecordHelper.ToDbValue(SendRequestID));
                adapter.DataAdapter.Fill(ActionDataDs);

                return ActionDataDs;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                throw new DataAccessException(StringTable.ProcessLoadInTransactionError(), e);
            }
        }

        /// <summary>
        /// The caller's transaction, or null, is attached before the query. On failure that
        /// transaction is rolled back here before the rethrow, so a caller that catches the
        /// DataAccessException finds its transaction already ended.
        /// </summary>
        public static ActionSet GetByIdInTransaction(Guid SendRequestID, System.Data.IDbTransaction transaction = null)
        {
            ProcedureAdapter adapter = null;

            try
            {
                adapter = new ProcedureAdapter(ref DbConnectionManager.Connection);

                // A null transaction leaves the query outside any transaction.
                adapter.Transaction = transaction;

                ActionSet ActionDataDs = new ActionSet();

                adapter.DataAdapter.SelectCommand = adapter.SelectCommand;
                adapter.DataAdapter.SelectCommand.Transaction = adapter.Transaction;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.ProcessKeyParameter(), RecordHelper.ToDbValue(SendRequestID));
                adapter.DataAdapter.Fill(ActionDataDs);

                return ActionDataDs;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                if (adapter.Transaction != null)
                {
                    adapter.Transaction.Rollback();
                }
                throw new DataAccessException(StringTable.ProcessLoadInTransactionError(), e);
            }
        }

        /// <summary>
        /// Runs the text held by the adapter's DeleteCommand through Fill, bound to
        /// ProcessKeyParameter and ProcessNumberParameter, and returns the filled set.
        /// </summary>
        public static ActionSet GetByIdAndNumber(Guid SendRequestID, Int32 ActionCode)
        {
            try
            {
                ProcedureAdapter adapter = new ProcedureAdapter(ref DbConnectionManager.Connection);
                ActionSet ActionDataDs = new ActionSet();
                adapter.DataAdapter.SelectCommand = adapter.DeleteCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.ProcessKeyParameter(), RecordHelper.ToDbValue(SendRequestID));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.ProcessNumberParameter(), RecordHelper.ToDbValue(ActionCode));
                adapter.DataAdapter.Fill(ActionDataDs);

                return ActionDataDs;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                throw new DataAccessException(StringTable.ProcessLoadError(), e);
            }
        }

        /// <summary>
        /// Gives the new row a fresh Guid Id but does not add it to ActionRecords; the caller must
        /// set the other columns and add it before InsertProcess can find it among the Added rows.
        /// </summary>
        public static ActionSet.ContactPerson CreateRow(ActionSet dt)
        {
            ActionSet.ContactPerson newrw = dt.ActionRecords.NewActionRecord();
            newrw.Id = Guid.NewGuid();
            return newrw;
        }

        /// <summary>
        /// Inserts the Added rows of ActionRecords, then one unfinished mark per linked procedure,
        /// and commits both together, so a failing mark insert also undoes the process row. Returns
        /// the Id of the first added row.
        /// </summary>
        public static Guid InsertProcess(ActionSet dt)
        {
            // Row 0 must exist; an empty table throws here, outside the try, so no transaction is
            // opened and the error is not wrapped.
            ActionSet.ContactPerson actionrow = dt.ActionRecords[0];
            // The procedure lookups also run before the transaction, so their failures escape
            // unwrapped as well.
            ManagerProcedureDataSet actiondatadocdata = ProcedureService.LoadByParent(actionrow.ParentId);
            ManagerProcedureDataSet.ManagerProcedureRow actiondatarow = null;
            if (!actionrow.IsProcedureIdNull())
            {
                // Takes only the first procedure returned for that identifier.
                actiondatarow = ProcedureService.LoadByIdentifier(actionrow.ProcedureId).ManagerProcedures[0];
            }

            ProcedureAdapter adapter = new ProcedureAdapter(ref DbConnectionManager.Connection);

            Guid newActionid;
            try
            {

                // Both adapters are built on DbConnectionManager.Connection, so this one
                // transaction on that connection covers every insert below.
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);

                adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;

                DbAdapterHelper.UpdateTable(adapter.DataAdapter, dt.ActionRecords.GetChanges(DataRowState.Added));

                // UpdateTable received a copy from GetChanges, so the rows in dt.ActionRecords are
                // still Added here; this second call yields them again, and row 0 is the first
                // added row.
                newActionid = ((ActionSet.ContactPerson)dt.ActionRecords.GetChanges(DataRowState.Added).Rows[0]).Id;

                ReportDataSet ReportedActionsDs = new ReportDataSet();

                // With no ProcedureId, a mark is made for every procedure of the parent. Example:
                // a parent with three procedures gives three rows, each with ProcessId set to that
                // procedure's IdentifierValue4 and ActionId set to the new Id.
                if (actionrow.IsProcedureIdNull())
                {
                    foreach (ManagerProcedureDataSet.ManagerProcedureRow action in actiondatadocdata.ManagerProcedures)
                    {
                        ActionRepository.FillActionRow(ReportedActionsDs, action.IdentifierValue4, newActionid, false, System.DateTime.Now);
                    }
                }
                else
                {
                    ActionRepository.FillActionRow(ReportedActionsDs, actiondatarow.IdentifierValue4, newActionid, false, System.DateTime.Now);
                }

                // A parent with no procedures yields no marks, and the second adapter is then
                // never created.
                if (ReportedActionsDs.ReportItems.Count > 0)
                {
                    ManagerProcedureAdapter actionsAdapter = new ManagerProcedureAdapter(ref DbConnectionManager.Connection);
                    // Both the adapter and its InsertCommand must carry the outer transaction, or
                    // the insert would run outside it.
                    actionsAdapter.Transaction = adapter.Transaction;
                    actionsAdapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
                    DbAdapterHelper.UpdateTable(actionsAdapter.DataAdapter, ReportedActionsDs.ReportItems.GetChanges(DataRowState.Added));
                }

                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                // Undoes the process row and any marks already sent.
                adapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.ProcessInsertError(), e);
            }

            return newActionid;
        }

        /// <summary>
        /// Sends only the Modified rows of the whole dataset; Added and Deleted rows are dropped by
        /// GetChanges, and only UpdateCommand is enlisted. With no modified rows GetChanges returns
        /// null, Update then throws, and this ends in the rollback and a DataAccessException.
        /// </summary>
        public static void UpdateProcesses(ActionSet dt)
        {
            ProcedureAdapter adapter = new ProcedureAdapter(ref DbConnectionManager.Connection);

            try
            {
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);

                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;

                adapter.DataAdapter.Update(dt.GetChanges(DataRowState.Modified));

                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                adapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.ProcessUpdateError(), e);
            }
        }

        /// <summary>
        /// Runs DeleteCommand directly with ProcessIdParameter bound to id, inside its own
        /// transaction.
        /// </summary>
        public static void DeleteProcess(Guid id)
        {
            ProcedureAdapter adapter = new ProcedureAdapter(ref DbConnectionManager.Connection);

            try
            {
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);

                ((AdapterBase)adapter).DeleteCommand.Transaction = adapter.Transaction;
                DbAdapterHelper.AddValueParameter(((AdapterBase)adapter).DeleteCommand, StringTable.ProcessIdParameter(), RecordHelper.ToDbValue(id));
                ((AdapterBase)adapter).DeleteCommand.ExecuteNonQuery();

                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                adapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.ProcessDeleteError(), e);
            }
        }

        /// <summary>
        /// Status 0 gives the pending text and 1 the active text; any other value, such as 2, 5 or
        /// a negative number, gives the completed text.
        /// </summary>
        public static string GetStatusText(ActionSet.ContactPerson newrw)
        {
            string newStatus = string.Empty;
            if (newrw.Status == 0)
            {
                newStatus = StringTable.StatusPendingText();
            }
            else if (newrw.Status == 1)
            {
                newStatus = StringTable.StatusActiveText();
            }
            else
            {
                newStatus = StringTable.StatusCompletedText();
            }
            return newStatus;
        }
    }

    /// <summary>
    /// Holds no instance state; it serves the ReportDataSet marks that link a process to an action.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ActionRepository
    {
        private static ILog log = LogFactory.GetLogger();

        public ActionRepository()
        {
        }

        /// <summary>
        /// Fills from SecondaryCommand and copies each row into an ActionStatus; when PlannedDate
        /// is null in the row, the object's PlannedDate is left unset.
        /// </summary>
        public static List<GARTARO.Domain.ActionStatus> GetAllStatuses()
        {
            try
            {
                ManagerProcedureAdapter adapter = new ManagerProcedureAdapter(ref DbConnectionManager.Connection);
                ReportDataSet ReportedActionsDs = new ReportDataSet();

                adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
                adapter.DataAdapter.Fill(ReportedActionsDs);

                List<GARTARO.Domain.ActionStatus> reportedActionList = new List<GARTARO.Domain.ActionStatus>();

                foreach (ReportDataSet.ReportItemRow item in ReportedActionsDs.ReportItems)
                {
                    GARTARO.Domain.ActionStatus act = new ActionStatus();
                    // ProcessId goes to ManProcID and ActionId to ActionID.
                    act.ManProcID = (Guid)item.ProcessId;
                    act.ActionID = (Guid)item.ActionId;
                    act.IsDone = (Boolean)item.IsDone;
                    if (!item.IsPlannedDateNull())
                    {
                        act.PlannedDate = (DateTime)item.PlannedDate;
                    }

                    reportedActionList.Add(act);
                }

                return reportedActionList;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                throw new DataAccessException(StringTable.ActionLoadError(), e);
            }
        }

        /// <summary>
        /// Returns every mark matching the pair; the set may hold no rows, and RecordAction and
        /// SaveAction read only row 0. Logs a warning on every call.
        /// </summary>
        public static ReportDataSet FindAction(Guid id, Guid actionId, IDbConnection connection = null)
        {
            log.WarnFormat(StringTable.MethodCallWarningFormat(), typeof(ActionRepository).Name);
            try
            {
                if (connection == null)
                {
                    connection = DbConnectionManager.Connection;
                }
                // The constructor's ref argument refers to the local parameter, so a reassignment
                // inside the constructor never reaches DbConnectionManager.Connection.
                ManagerProcedureAdapter adapter = new ManagerProcedureAdapter(ref connection);
                ReportDataSet ActionDataDs = new ReportDataSet();

                adapter.DataAdapter.SelectCommand = ((AdapterBase)adapter).SelectCommand;

                // id is bound to LocalText649 and actionId to ProcessIdParameter; DeleteAction
                // binds the same two names in the same order.
                AddProcessIdParameter(adapter.DataAdapter.SelectCommand, id);
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.ProcessIdParameter(), RecordHelper.ToDbValue(actionId));

                adapter.DataAdapter.Fill(ActionDataDs);

                return ActionDataDs;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                throw new DataAccessException(StringTable.ActionLoadError(), e);
            }
        }

        /// <summary>
        /// Fills from SelectCommand with only LocalText649 bound to id, always on the shared
        /// connection.
        /// </summary>
        public static ReportDataSet FindActionsByProcess(Guid id)
        {
            ManagerProcedureAdapter adapter = null;

            try
            {
                adapter = new ManagerProcedureAdapter(ref DbConnectionManager.Connection);

                ReportDataSet ReportedActionsDs = new ReportDataSet();

                adapter.DataAdapter.SelectCommand = adapter.SelectCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(id));
                adapter.DataAdapter.Fill(ReportedActionsDs);

                return ReportedActionsDs;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                throw new DataAccessException(StringTable.ActionLoadError(), e);
            }
        }

        /// <summary>
        /// Same query as FindActionsByProcess, but the caller may pass its own connection; null
        /// falls back to the shared one.
        /// </summary>
        public static ReportDataSet FindActionsByProcessOn(Guid mproccaseid, System.Data.IDbConnection connection = null)
        {
            try
            {
                if (connection == null)
                {
                    connection = DbConnectionManager.Connection;
                }
                ManagerProcedureAdapter adapter = new ManagerProcedureAdapter(ref connection);
                ReportDataSet ActionDataDs = new ReportDataSet();

                adapter.DataAdapter.SelectCommand = adapter.SelectCommand;

                AddProcessIdParameter(adapter.DataAdapter.SelectCommand, mproccaseid);

                adapter.DataAdapter.Fill(ActionDataDs);

                return ActionDataDs;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                throw new DataAccessException(StringTable.ActionLoadError(), e);
            }
        }

        /// <summary>
        /// Runs InsertCommand through ExecuteScalar with LocalText649 bound to id, inside a
        /// transaction it begins itself. DBNull gives 0; a null result also gives 0, since
        /// Conversions.ToInteger maps null to 0; any other value is converted, so 4 gives 4.
        /// </summary>
        public static int CountActions(Guid id)
        {
            // Begun before the try, so a failure to start the transaction escapes unwrapped.
            IDbTransaction transaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);

            try
            {
                ManagerProcedureAdapter adapter = new ManagerProcedureAdapter(ref DbConnectionManager.Connection);
                adapter.Transaction = transaction;
                adapter.InsertCommand.Transaction = transaction;

                AddProcessIdParameter(adapter.InsertCommand, id);

                object result = adapter.InsertCommand.ExecuteScalar();

                // Committed before the result is read; the result is already held in the local
                // variable.
                transaction.Commit();
                if (Information.IsDBNull(RuntimeHelpers.GetObjectValue(result)))
                {
                    return 0;
                }
                else
                {
                    return Conversions.ToInteger(result);
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                transaction.Rollback();
                throw new DataAccessException(StringTable.ActionCountError(), e);
            }
        }

        /// <summary>
        /// Inserts only the Added rows of ReportItems, in its own transaction; tables built with
        /// FillActionRow hold rows in that state.
        /// </summary>
        public static void InsertActions(ReportDataSet dt)
        {
            ManagerProcedureAdapter adapter = null;

            try
            {
                adapter = new ManagerProcedureAdapter(ref DbConnectionManager.Connection);

                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);

                adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;

                DbAdapterHelper.UpdateTable(adapter.DataAdapter, dt.ReportItems.GetChanges(DataRowState.Added));

                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                adapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.ActionInsertError(), e);
            }
        }

        /// <summary>
        /// Sends the Modified rows of the whole dataset in its own transaction; as in
        /// UpdateProcesses, a dataset with no modified rows ends in a DataAccessException.
        /// </summary>
        public static void UpdateActions(ReportDataSet dt)
        {
            ManagerProcedureAdapter adapter = null;

            try
            {
                adapter = new ManagerProcedureAdapter(ref DbConnectionManager.Connection);

                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);

                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;

                adapter.DataAdapter.Update(dt.GetChanges(DataRowState.Modified));

                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                adapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.ActionUpdateError(), e);
            }
        }

        /// <summary>
        /// Deletes one mark, binding id to LocalText649 and mproccaseid to ProcessIdParameter, the
        /// same two names FindAction uses.
        /// </summary>
        public static void DeleteAction(Guid id, Guid mproccaseid)
        {
            ManagerProcedureAdapter adapter = null;

            try
            {
                adapter = new ManagerProcedureAdapter(ref DbConnectionManager.Connection);

                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);

                ((AdapterBase)adapter).DeleteCommand.Transaction = adapter.Transaction;
                AddProcessIdParameter(((AdapterBase)adapter).DeleteCommand, id);
                DbAdapterHelper.AddValueParameter(((AdapterBase)adapter).DeleteCommand, StringTable.ProcessIdParameter(), RecordHelper.ToDbValue(mproccaseid));

                ((AdapterBase)adapter).DeleteCommand.ExecuteNonQuery();

                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                adapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.ActionDeleteError(), e);
            }
        }

        /// <summary>
        /// Wraps DeleteProcessActions in a transaction of its own on the shared connection. On
        /// failure it rolls back if the transaction was begun, then rethrows: either the
        /// DataAccessException from DeleteProcessActions or the raw error from BeginTransaction.
        /// </summary>
        public static void DeleteActionWithTransaction(Guid id)
        {
            IDbTransaction transaction = null;
            try
            {
                transaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);

                DeleteProcessActions(id, transaction);

                transaction.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                if (transaction != null)
                {
                    transaction.Rollback();
                }
                // Rethrows without wrapping, keeping the original stack trace.
                throw;
            }
        }

        /// <summary>
        /// Runs UpdateCommand with LocalText649 bound to id in the caller's transaction; it neither
        /// commits nor rolls back, so the caller owns the outcome. That transaction must belong to
        /// DbConnectionManager.Connection, since the adapter is built on it.
        /// </summary>
        public static void DeleteProcessActions(Guid id, IDbTransaction transaction)
        {
            try
            {
                ManagerProcedureAdapter adapter = new ManagerProcedureAdapter(ref DbConnectionManager.Connection);

                adapter.UpdateCommand.Transaction = transaction;
                // Binds with an explicit DbType.Guid instead of the ToDbValue conversion used
                // elsewhere.
                DbAdapterHelper.AddParameter(adapter.UpdateCommand, StringTable.LocalText649(), id, DbType.Guid);

                adapter.UpdateCommand.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                throw new DataAccessException(StringTable.ProcessActionsDeleteError(), e);
            }
        }

        /// <summary>
        /// Binds id to LocalText649; FindAction, FindActionsByProcessOn, CountActions and
        /// DeleteAction all use it.
        /// </summary>
        private static void AddProcessIdParameter(IDbCommand dbcomm, Guid id)
        {
            DbAdapterHelper.AddValueParameter(dbcomm, StringTable.LocalText649(), RecordHelper.ToDbValue(id));
        }

        /// <summary>
        /// Устанавливает есть/ нет признак у действия
        /// </summary>
        /// <param name="id">Идентификатор дела</param>
        /// <param name="actionId">Идентификатор действия</param>
        public static void RecordAction(Guid id, Guid actionId, DateTime planDateTime)
        {
            // A lookup failure is shown to the user through MessageDisplay, the Err state is
            // cleared, and the method returns without saving. Otherwise the mark is flipped, and
            // SaveAction looks it up a second time.
            ReportDataSet dt = null;

            // Проверяем наличие отметки в таблице отметок о действиях
            bool actionAllreadyExist = false;
            try
            {
                dt = FindAction(id, actionId);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                MessageDisplay.ShowExceptionMessage(e, null);
                ProjectData.ClearProjectError();
                return;
            }
            // Only an existing mark with IsDone set counts as existing. Example: if it is done,
            // SaveAction receives false and clears it; if there is no row or the row is not done,
            // it receives true and the mark is saved as done.
            if (dt.ReportItems.Count > 0)
            {
                if (dt.ReportItems[0].IsDone)
                {
                    actionAllreadyExist = true;
                }
            }

            SaveAction(id, actionId, !actionAllreadyExist, planDateTime);
        }

        /// <summary>
        /// The row is added to the table, so it is in the Added state that InsertActions and
        /// InsertProcess send. PlannedDate and Note are always null, and IsCancelled and IsReported
        /// are false. DoneDate is set only when IsDone is true; InsertProcess passes false, so its
        /// DateTime.Now argument is ignored.
        /// </summary>
        internal static void FillActionRow(ReportDataSet table, Guid mproccaseid, Guid actionid, Boolean IsDone, DateTime isDoneDate)
        {
            ReportDataSet.ReportItemRow newrow = table.ReportItems.NewReportItemRow();
            newrow.ProcessId = mproccaseid;
            newrow.ActionId = actionid;
            newrow.SetPlannedDateNull();
            newrow.SetNoteNull();
            newrow.IsDone = IsDone;
            newrow.IsCancelled = false;
            newrow.IsReported = false;
            if (IsDone)
            {
                newrow.DoneDate = isDoneDate;
            }
            else
            {
                newrow.SetDoneDateNull();
            }
            table.ReportItems.AddReportItemRow(newrow);
        }

        /// <summary>
        /// Builds one unfinished mark per ActionRecords row, with ProcessId set to mproccaseid and
        /// ActionId set to the row's Id, and inserts them in the caller's transaction without
        /// committing.
        /// </summary>
        public static void InsertProcessActions(IDbTransaction transaction, ActionSet dt, Guid mproccaseid)
        {
            ReportDataSet ReportedActionsDs = new ReportDataSet();

            foreach (ActionSet.ContactPerson action in dt.ActionRecords)
            {
                FillActionRow(ReportedActionsDs, mproccaseid, action.Id, false, System.DateTime.Now);
            }
            if (ReportedActionsDs.ReportItems.Count > 0)
            {
                ManagerProcedureAdapter actionsAdapter = new ManagerProcedureAdapter(ref DbConnectionManager.Connection);
                actionsAdapter.Transaction = transaction;
                actionsAdapter.DataAdapter.InsertCommand.Transaction = transaction;
                DbAdapterHelper.UpdateTable(actionsAdapter.DataAdapter, ReportedActionsDs.ReportItems.GetChanges(DataRowState.Added));
            }
        }

        /// <summary>
        /// If no mark exists, a new one is built and inserted with InsertActions; otherwise row 0
        /// gets the new IsDone value and UpdateActions sends it. When closing, planDateTime becomes
        /// DoneDate; when reopening, DoneDate is cleared. A lookup failure here propagates as a
        /// DataAccessException.
        /// </summary>
        public static void SaveAction(Guid id, Guid actionId, Boolean actionClosed, DateTime planDateTime)
        {
            ReportDataSet dt = FindAction(id, actionId);
            if (dt.ReportItems.Count == 0)
            {
                ReportDataSet newDT = new ReportDataSet();
                FillActionRow(newDT, id, actionId, actionClosed, planDateTime);
                InsertActions(newDT);
            }
            else
            {
                ReportDataSet.ReportItemRow newrw = dt.ReportItems[0];
                newrw.IsDone = actionClosed;
                if (actionClosed)
                {
                    newrw.DoneDate = planDateTime;
                }
                else
                {
                    newrw.SetDoneDateNull();
                }
                UpdateActions(dt);
            }
        }
    }
}
