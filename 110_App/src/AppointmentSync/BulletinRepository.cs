/*
 * Reads and writes creditor-meeting bulletin rows held in BulletinDataSet. Each method builds a
 * new AssemblyDataAdapter on the shared DbConnectionManager.Connection, or on a connection passed
 * in. It then picks one of the adapter's prepared commands, adds Guid, stage or date parameters,
 * and either fills a fresh dataset or runs the command directly. Any failure is wrapped in a
 * DataAccessException carrying a StringTable message. Insert, update and delete open a
 * ReadCommitted transaction, commit on success and roll back before rethrowing. The Find and Match
 * helpers link bulletins to the manager-procedure record loaded through ProcedureService by
 * comparing row ids with per-stage identifier columns.
 */
using AmaCore;
using App.Data2;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataSync;
using log4net;
using Microsoft.VisualBasic.CompilerServices;
using OBVEVO.Domain.CreditorMeetings.Agenda;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace AppointmentSync
{
    /// <summary>
    /// COM clients can create instances through the public parameterless constructor, but COM sees
    /// only instance members, so the static methods below are reached only from .NET callers.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class BulletinRepository
    {


        /// <summary>
        /// One logger shared by every method; several fetches write WarnFormat entries at their
        /// start and end so their timing can be traced.
        /// </summary>
        private static ILog log = LogFactory.GetLogger();

        public BulletinRepository()
        {
        }

        /// <summary>
        /// Добавление новой записи собрания кредиторов
        /// </summary>
        public static BulletinDataSet.CreditorMeetingRow NewBulletinRow(BulletinDataSet ds)
        {
            // NewCreditorMeetingRow only creates a detached row, so the caller must add it to
            // ds.Bulletin before InsertBulletins can find it as an Added row.
            BulletinDataSet.CreditorMeetingRow row = ds.Bulletin.NewCreditorMeetingRow();
            // The key is assigned on the client, so the row already has its Id before it is saved
            // and that Id can be used to link it elsewhere.
            row.Id = System.Guid.NewGuid();
            return row;
        }

        /// <summary>
        /// Saves only the rows in the Bulletin table that are in the Added state and returns the
        /// first of them, or null when there are none.
        /// </summary>
        public static BulletinDataSet.CreditorMeetingRow InsertBulletins(BulletinDataSet meetingDS)
        {
            AssemblyDataAdapter dal = null;
            try
            {
                dal = new AssemblyDataAdapter(ref DbConnectionManager.Connection);
                // The adapter's InsertCommand must carry this transaction before Update runs,
                // because ADO.NET rejects a command that runs on a connection with a pending
                // transaction without being enlisted in it.
                dal.Transaction = dal.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                dal.DataAdapter.InsertCommand.Transaction = dal.Transaction;
                // GetChanges returns a copy holding only the Added rows, or null when there are
                // none; the null case is used below to end without touching the database.
                System.Data.DataTable changes = meetingDS.Bulletin.GetChanges(DataRowState.Added);
                if (changes == null)
                {
                    // The transaction was opened before the empty check, so it is rolled back here
                    // to leave the connection with no pending transaction.
                    dal.Transaction.Rollback();
                    return null;
                }
                meetingDS.Merge(changes);
                dal.DataAdapter.Update(meetingDS);
                // The returned row is the first row of the copied changes table, not the matching
                // row in meetingDS, so later edits to it do not reach the caller's dataset.
                BulletinDataSet.CreditorMeetingRow row = (BulletinDataSet.CreditorMeetingRow)changes.Rows[0];
                dal.Transaction.Commit();
                return row;
            }
            catch (Exception ex)
            {
                dal.Transaction.Rollback();
                throw new DataAccessException(StringTable.SaveBulletinsError(), ex);
            }

        }

        /// <summary>
        /// Sends every pending change in meetingDS through the adapter inside one transaction, so a
        /// failure on any row leaves none of them saved.
        /// </summary>
        public static void UpdateBulletins(BulletinDataSet meetingDS)
        {
            AssemblyDataAdapter dal = null;
            try
            {
                dal = new AssemblyDataAdapter(ref DbConnectionManager.Connection);
                dal.Transaction = dal.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                dal.DataAdapter.UpdateCommand.Transaction = dal.Transaction;
                dal.DataAdapter.Update(meetingDS);
                dal.Transaction.Commit();
            }
            catch (Exception ex)
            {
                dal.Transaction.Rollback();
                throw new DataAccessException(StringTable.UpdateBulletinsError(), ex);
            }

        }

        /// <summary>
        /// Marks the bulletin through the update command built by GetUpdateIsFirstAssemblyCommand,
        /// run directly with the Id, rather than through the adapter's DeleteCommand that
        /// ExecuteDelete uses.
        /// </summary>
        public static void DeleteBulletin(System.Guid id)
        {
            AssemblyDataAdapter dal = null;
            try
            {
                dal = new AssemblyDataAdapter(ref DbConnectionManager.Connection);
                // The command is replaced before the transaction is attached, because the
                // transaction has to be set on the command object that will actually run.
                dal.DataAdapter.UpdateCommand = dal.GetUpdateIsFirstAssemblyCommand();
                dal.Transaction = dal.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                dal.DataAdapter.UpdateCommand.Transaction = dal.Transaction;
                DbAdapterHelper.AddValueParameter(dal.DataAdapter.UpdateCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(id));
                dal.DataAdapter.UpdateCommand.ExecuteNonQuery();
                dal.Transaction.Commit();
            }
            catch (Exception ex)
            {
                dal.Transaction.Rollback();
                throw new DataAccessException(StringTable.UpdateBulletinsError(), ex);
            }

        }

        /// <summary>
        /// Loads bulletin rows for one Id into a new dataset and logs its start with the class
        /// name.
        /// </summary>
        public static BulletinDataSet FetchByMeeting(System.Guid id)
        {

            log.WarnFormat(StringTable.FetchByMeetingLogFormat(), typeof(BulletinRepository).Name);
            try
            {
                AssemblyDataAdapter dal = new AssemblyDataAdapter(ref DbConnectionManager.Connection);
                BulletinDataSet ds = new BulletinDataSet();
                // The select runs through the command the adapter exposes as InsertCommand,
                // filtered by the Id bound under the LocalText638 parameter name.
                dal.DataAdapter.SelectCommand = dal.InsertCommand;
                DbAdapterHelper.AddValueParameter(dal.DataAdapter.SelectCommand, StringTable.LocalText638(), RecordHelper.ToDbValue(id));
                dal.DataAdapter.Fill(ds);
                return ds;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.FetchByMeetingError(), ex);
            }
        }

        /// <summary>
        /// Returns only the Bulletin table; it still belongs to its dataset, so callers get the
        /// typed rows without the dataset wrapper.
        /// </summary>
        public static DataTable FetchByMeetingAndType(System.Guid meetingId, ProcedureStage stage)
        {
            try
            {
                AssemblyDataAdapter dal = new AssemblyDataAdapter(ref DbConnectionManager.Connection);
                BulletinDataSet ds = new BulletinDataSet();
                ((AdapterBase)dal).SelectCommand.Connection = DbConnectionManager.Connection;
                // The command is tied to the shared connection first, so Fill can open and close
                // that connection around the query.
                DbAdapterHelper.AddValueParameter(((AdapterBase)dal).SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(meetingId));
                DbAdapterHelper.AddValueParameter(((AdapterBase)dal).SelectCommand, StringTable.MeetingTypeParameter(), RecordHelper.ToDbValue(stage));
                dal.DataAdapter.SelectCommand = ((AdapterBase)dal).SelectCommand;
                dal.DataAdapter.Fill(ds);
                return ds.Bulletin;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.FetchBulletinsError(), ex);
            }
        }

        /// <summary>
        /// Filters by meeting Id and date through the adapter's DeleteCommand used as a select; the
        /// date is passed as given, with its time part.
        /// </summary>
        public static BulletinDataSet FetchByDate(System.DateTime date, System.Guid meetingId)
        {
            try
            {
                AssemblyDataAdapter dal = new AssemblyDataAdapter(ref DbConnectionManager.Connection);
                BulletinDataSet ds = new BulletinDataSet();
                dal.DataAdapter.SelectCommand = dal.DeleteCommand;
                DbAdapterHelper.AddValueParameter(dal.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(meetingId));
                DbAdapterHelper.AddValueParameter(dal.DataAdapter.SelectCommand, StringTable.DateParameter(), RecordHelper.ToDbValue(date));
                dal.DataAdapter.Fill(ds);
                return ds;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.FetchByDateError(), ex);
            }
        }

        /// <summary>
        /// Возвращает ближайшее предстоящее собрание, а если его нет, последнее прошедшее
        /// </summary>
        public static BulletinDataSet FetchLatestBulletin(System.Guid meetingId, System.DateTime date, ProcedureStage stage = ProcedureStage.Stage0, bool absentee = false)
        {
            // Start and end log entries bracket the query and the selection below; the end entry
            // is skipped when an exception is thrown.
            log.WarnFormat(StringTable.FetchLatestStartLogFormat(), typeof(BulletinRepository).Name);
            try
            {
                AssemblyDataAdapter dal = new AssemblyDataAdapter(ref DbConnectionManager.Connection);
                BulletinDataSet loaded = new BulletinDataSet();
                dal.DataAdapter.SelectCommand = dal.GetSelectByManProcIdByTypeByAbsentee();
                DbAdapterHelper.AddValueParameter(dal.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(meetingId));
                DbAdapterHelper.AddParameter(dal.DataAdapter.SelectCommand, StringTable.MeetingTypeParameter(), (int)stage, DbType.Int32);
                DbAdapterHelper.AddParameter(dal.DataAdapter.SelectCommand, StringTable.AbsenteeParameter(), absentee, DbType.Boolean);
                dal.DataAdapter.Fill(loaded);
                // The result is a separate dataset that holds at most one row, or no rows when
                // nothing qualifies or the query returned nothing.
                BulletinDataSet result = new BulletinDataSet();
                if (loaded.Bulletin.Count > 0)
                {
                    // Rows on or after today are ordered newest first, and LastOrDefault takes the
                    // earliest of them; for example, with today as day 10 and rows dated days 8,
                    // 12 and 15, days 12 and 15 qualify and day 12 is chosen. Rows with no date
                    // are ignored.
                    BulletinDataSet.CreditorMeetingRow row = loaded.Bulletin
                        .Where(r => !r.IsMeetingDateNull() && DateTime.Compare(r.MeetingDate.Date, DateTime.Now.Date) >= 0)
                        .OrderByDescending(r => r.MeetingDate)
                        .LastOrDefault();
                    if (row != null)
                    {
                        result.Bulletin.NewCreditorMeetingRow();
                        // The values are copied through ItemArray into a new row, because a
                        // DataRow cannot be added to a second table; AcceptChanges then marks it
                        // Unchanged so a later Update would not insert it.
                        result.Bulletin.Rows.Add(row.ItemArray);
                        result.AcceptChanges();
                    }
                    else
                    {
                        // With no meeting today or later, rows up to today are ordered oldest
                        // first and LastOrDefault takes the latest; for rows dated days 3 and 8
                        // with today as day 10, day 8 is chosen.
                        row = loaded.Bulletin
                            .Where(r => !r.IsMeetingDateNull() && DateTime.Compare(r.MeetingDate.Date, DateTime.Now.Date) <= 0)
                            .OrderBy(r => r.MeetingDate)
                            .LastOrDefault();
                        if (row != null)
                        {
                            result.Bulletin.NewCreditorMeetingRow();
                            result.Bulletin.Rows.Add(row.ItemArray);
                            result.AcceptChanges();
                        }
                    }
                }
                log.WarnFormat(StringTable.FetchLatestEndLogFormat(), typeof(BulletinRepository).Name);
                return result;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.FetchBulletinsError(), ex);
            }
        }

        /// <summary>
        /// When no connection is passed, the shared connection is used, so callers holding their
        /// own connection, for example inside other work, can run the same query on it.
        /// </summary>
        public static BulletinDataSet FetchByIdWithConnection(System.Guid id, IDbConnection connection = null)
        {
            log.WarnFormat(StringTable.FetchWithConnectionStartLogFormat(), typeof(BulletinRepository).Name, id);
            try
            {
                if (connection == null)
                    connection = DbConnectionManager.Connection;
                AssemblyDataAdapter dal = new AssemblyDataAdapter(ref connection);
                dal.DataAdapter.SelectCommand = dal.GetSelectAssembliesForManProcId();
                DbAdapterHelper.AddValueParameter(dal.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(id));
                BulletinDataSet ds = new BulletinDataSet();
                dal.DataAdapter.Fill(ds);
                log.WarnFormat(StringTable.FetchWithConnectionEndLogFormat(), typeof(BulletinRepository).Name, id);
                return ds;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.FetchBulletinsError(), ex);
            }
        }

        public static BulletinDataSet FetchByIdentifier(System.Guid id)
        {
            try
            {
                AssemblyDataAdapter dal = new AssemblyDataAdapter(ref DbConnectionManager.Connection);
                // Selects through the adapter's default SelectCommand, filtered only by the Id.
                dal.DataAdapter.SelectCommand = dal.SelectCommand;
                DbAdapterHelper.AddValueParameter(dal.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(id));
                BulletinDataSet ds = new BulletinDataSet();
                dal.DataAdapter.Fill(ds);
                return ds;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.FetchBulletinsError(), ex);
            }
        }

        public static BulletinDataSet FetchAllBulletins()
        {
            try
            {
                AssemblyDataAdapter dal = new AssemblyDataAdapter(ref DbConnectionManager.Connection);
                BulletinDataSet ds = new BulletinDataSet();
                // Runs SecondaryCommand with no parameters, so every row that command returns is
                // loaded.
                dal.DataAdapter.SelectCommand = dal.SecondaryCommand;
                dal.DataAdapter.Fill(ds);
                return ds;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.FetchAllError(), ex);
            }
        }

        /// <summary>
        /// FindBulletin and ListBulletinDates both rely on this query to get all bulletins of one
        /// meeting and stage before picking rows in memory.
        /// </summary>
        public static BulletinDataSet FetchByMeetingType(System.Guid meetingId, ProcedureStage stage)
        {
            log.WarnFormat(StringTable.FetchByMeetingTypeStartLogFormat(), typeof(BulletinRepository).Name);
            try
            {
                AssemblyDataAdapter dal = new AssemblyDataAdapter(ref DbConnectionManager.Connection);
                BulletinDataSet ds = new BulletinDataSet();
                dal.DataAdapter.SelectCommand = ((AdapterBase)dal).SelectCommand;
                DbAdapterHelper.AddValueParameter(dal.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(meetingId));
                DbAdapterHelper.AddValueParameter(dal.DataAdapter.SelectCommand, StringTable.MeetingTypeParameter(), RecordHelper.ToDbValue(stage));
                dal.DataAdapter.Fill(ds);
                log.WarnFormat(StringTable.FetchByMeetingTypeEndLogFormat(), typeof(BulletinRepository).Name);
                return ds;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.FetchBulletinsError(), ex);
            }
        }

        public static BulletinDataSet FetchByTypeWithLog(System.Guid meetingId, ProcedureStage stage)
        {
            log.WarnFormat(StringTable.FetchByTypeStartLogFormat(), typeof(BulletinRepository).Name);
            try
            {
                AssemblyDataAdapter dal = new AssemblyDataAdapter(ref DbConnectionManager.Connection);
                BulletinDataSet ds = new BulletinDataSet();
                dal.DataAdapter.SelectCommand = dal.GetSelectByManProcIdByType();
                DbAdapterHelper.AddValueParameter(dal.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(meetingId));
                DbAdapterHelper.AddValueParameter(dal.DataAdapter.SelectCommand, StringTable.MeetingTypeParameter(), RecordHelper.ToDbValue(stage));
                dal.DataAdapter.Fill(ds);
                log.WarnFormat(StringTable.FetchByTypeEndLogFormat(), typeof(BulletinRepository).Name);
                return ds;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.FetchByTypeError(), ex);
            }
        }

        public static BulletinDataSet FetchByOwner(System.Guid meetingId)
        {
            try
            {
                AssemblyDataAdapter dal = new AssemblyDataAdapter(ref DbConnectionManager.Connection);
                BulletinDataSet ds = new BulletinDataSet();
                // Uses the command from GetSelectDoneCommand, filtered only by the meeting Id.
                dal.DataAdapter.SelectCommand = dal.GetSelectDoneCommand();
                DbAdapterHelper.AddValueParameter(dal.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(meetingId));
                dal.DataAdapter.Fill(ds);
                return ds;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.FetchDoneError(), ex);
            }
        }

        public static BulletinDataSet FetchByOwnerAndType(System.Guid meetingId, ProcedureStage stage)
        {
            try
            {
                AssemblyDataAdapter dal = new AssemblyDataAdapter(ref DbConnectionManager.Connection);
                BulletinDataSet ds = new BulletinDataSet();
                dal.DataAdapter.SelectCommand = dal.GetSelectFirstDoneAssemblyCommand();
                DbAdapterHelper.AddValueParameter(dal.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(meetingId));
                DbAdapterHelper.AddValueParameter(dal.DataAdapter.SelectCommand, StringTable.MeetingTypeParameter(), RecordHelper.ToDbValue(stage));
                dal.DataAdapter.Fill(ds);
                return ds;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.FetchDoneError(), ex);
            }
        }

        public static BulletinDataSet FetchWithConnection(System.Guid meetingId, ProcedureStage stage = ProcedureStage.Stage0, IDbConnection connection = null)
        {
            try
            {
                if (connection == null)
                    connection = DbConnectionManager.Connection;
                AssemblyDataAdapter dal = new AssemblyDataAdapter(ref connection);
                BulletinDataSet ds = new BulletinDataSet();
                // Same parameters as FetchByOwnerAndType, but uses the command from
                // GetSelectFirstDoneOrIncompleteAssemblyCommand, on the given or shared
                // connection.
                dal.DataAdapter.SelectCommand = dal.GetSelectFirstDoneOrIncompleteAssemblyCommand();
                DbAdapterHelper.AddValueParameter(dal.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(meetingId));
                DbAdapterHelper.AddValueParameter(dal.DataAdapter.SelectCommand, StringTable.MeetingTypeParameter(), RecordHelper.ToDbValue(stage));
                dal.DataAdapter.Fill(ds);
                return ds;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.FetchFirstError(), ex);
            }
        }

        public static BulletinDataSet FetchOnDate(System.Guid meetingId, System.DateTime date, ProcedureStage stage = ProcedureStage.Stage0)
        {
            try
            {
                AssemblyDataAdapter dal = new AssemblyDataAdapter(ref DbConnectionManager.Connection);
                BulletinDataSet ds = new BulletinDataSet();
                dal.DataAdapter.SelectCommand = dal.UpdateCommand;
                DbAdapterHelper.AddValueParameter(dal.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(meetingId));
                DbAdapterHelper.AddValueParameter(dal.DataAdapter.SelectCommand, StringTable.MeetingTypeParameter(), RecordHelper.ToDbValue(stage));
                // The window runs from midnight of the given day to midnight of the next, so a
                // meeting at 15:30 on day D falls in the range for D whatever time of day the
                // caller passed.
                DbAdapterHelper.AddValueParameter(dal.DataAdapter.SelectCommand, StringTable.DateFromParameter(), RecordHelper.ToDbValue(date.Date));
                DbAdapterHelper.AddValueParameter(dal.DataAdapter.SelectCommand, StringTable.DateToParameter(), RecordHelper.ToDbValue(date.Date.AddDays(1d)));
                dal.DataAdapter.Fill(ds);
                return ds;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.FetchBulletinsError(), ex);
            }
        }

        /// <summary>
        /// Returns Guid.Empty when no bulletin matches, so callers test against Guid.Empty rather
        /// than null.
        /// </summary>
        public static System.Guid GetBulletinId(System.Guid id, ProcedureStage stage = ProcedureStage.Stage0)
        {
            BulletinDataSet.CreditorMeetingRow row = FindBulletin(id, stage);
            System.Guid result;
            if (row == null)
                result = System.Guid.Empty;
            else
                result = row.Id;

            return result;
        }

        /// <summary>
        /// The same Id is used both as the meeting filter for FetchByMeetingType and as the key for
        /// loading the procedure record that MatchBulletin compares against.
        /// </summary>
        public static BulletinDataSet.CreditorMeetingRow FindBulletin(System.Guid id, ProcedureStage stage = ProcedureStage.Stage0)
        {
            BulletinDataSet loaded = FetchByMeetingType(id, stage);
            return MatchBulletin(ProcedureService.LoadByIdentifier(id), loaded, stage);
        }

        public static BulletinDataSet FetchByFirstAgenda(System.Guid id, ProcedureStage stage = ProcedureStage.Stage0)
        {
            // Uses only the first procedure row; if LoadByIdentifier yields no rows,
            // FirstOrDefault gives null and FetchByAgendaItem throws ArgumentNullException.
            return FetchByAgendaItem(ProcedureService.LoadByIdentifier(id).ManagerProcedure.FirstOrDefault(), stage);
        }

        public static BulletinDataSet FetchByAgendaItem(ManagerProcedureDataSet.ManagerProcedureRow procedure, ProcedureStage stage = ProcedureStage.Stage0)
        {
            if (procedure == null)
                throw new ArgumentNullException(StringTable.AgendaItemArgumentName());

            // Each stage reads its own identifier column: Stage2 uses IdentifierValue10, Stage3
            // IdentifierValue11, Stage4 IdentifierValue12, and Stage0 and Stage1 both use
            // IdentifierValue9. A null column, or a stage not listed here, gives null instead of a
            // dataset.
            switch (stage)
            {
                case ProcedureStage.Stage2:
                    if (!procedure.IsColumn40Null())
                        return FetchByMeeting(procedure.IdentifierValue10);
                    break;
                case ProcedureStage.Stage3:
                    if (!procedure.IsColumn41Null())
                        return FetchByMeeting(procedure.IdentifierValue11);
                    break;
                case ProcedureStage.Stage4:
                    if (!procedure.IsColumn42Null())
                        return FetchByMeeting(procedure.IdentifierValue12);
                    break;
                case ProcedureStage.Stage0:
                case ProcedureStage.Stage1:
                    if (!procedure.IsColumn39Null())
                        return FetchByMeeting(procedure.IdentifierValue9);
                    break;
            }
            return null;
        }

        /// <summary>
        /// Returns the first bulletin row, in dataset order, whose Id equals the procedure's
        /// identifier for the stage, or null when none does or the meetings table is empty.
        /// </summary>
        private static BulletinDataSet.CreditorMeetingRow MatchBulletin(ManagerProcedureDataSet procedures, BulletinDataSet meetings, ProcedureStage stage = ProcedureStage.Stage0)
        {
            foreach (BulletinDataSet.CreditorMeetingRow row in meetings.Bulletin)
            {
                // Only the first procedure row is consulted, and it is read only once there is at
                // least one bulletin row; an empty procedures table then throws
                // IndexOutOfRangeException.
                ManagerProcedureDataSet.ManagerProcedureRow procedure = procedures.ManagerProcedure[0];
                switch (stage)
                {
                    case ProcedureStage.Stage2:
                        if (!procedure.IsColumn40Null() && row.Id.Equals(procedure.IdentifierValue10))
                            return row;
                        break;
                    case ProcedureStage.Stage3:
                        if (!procedure.IsColumn41Null() && row.Id.Equals(procedure.IdentifierValue11))
                            return row;
                        break;
                    case ProcedureStage.Stage4:
                        if (!procedure.IsColumn42Null() && row.Id.Equals(procedure.IdentifierValue12))
                            return row;
                        break;
                    // Here the default case also takes Stage0, Stage1 and any other value, unlike
                    // FetchByAgendaItem, which returns null for stages it does not list.
                    default:
                        if (!procedure.IsColumn39Null() && row.Id.Equals(procedure.IdentifierValue9))
                            return row;
                        break;
                }
            }
            return null;
        }

        /// <summary>
        /// Loads every bulletin linked to the Id and keeps the first one that is referenced by the
        /// procedure through either IdentifierValue9 or IdentifierValue12.
        /// </summary>
        public static BulletinDataSet.CreditorMeetingRow FindLatestBulletin(System.Guid id)
        {
            BulletinDataSet loaded = FetchByIdWithConnection(id, (IDbConnection)null);
            return MatchAnyBulletin(ProcedureService.LoadByIdentifier(id), loaded);
        }

        private static BulletinDataSet.CreditorMeetingRow MatchAnyBulletin(ManagerProcedureDataSet procedures, BulletinDataSet meetings)
        {
            foreach (BulletinDataSet.CreditorMeetingRow row in meetings.Bulletin)
            {
                // Both identifiers are checked for each row before moving to the next row, so the
                // earliest row in dataset order wins even when a later row matches the other
                // identifier.
                if (!procedures.ManagerProcedure[0].IsColumn39Null() && row.Id == procedures.ManagerProcedure[0].IdentifierValue9)
                    return row;
                if (!procedures.ManagerProcedure[0].IsColumn42Null() && row.Id == procedures.ManagerProcedure[0].IdentifierValue12)
                    return row;
            }
            return null;
        }

        /// <summary>
        /// The outcome comes wholly from ExecuteDelete: true after a committed delete, otherwise an
        /// exception; false is never returned.
        /// </summary>
        public static bool CanDeleteBulletin(BulletinDataSet.CreditorMeetingRow row, bool confirm)
        {
            return ExecuteDelete(row.Id);
        }

        private static bool ExecuteDelete(System.Guid id)
        {
            AssemblyDataAdapter dal = null;
            try
            {
                dal = new AssemblyDataAdapter(ref DbConnectionManager.Connection);
                dal.Transaction = dal.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                ((AdapterBase)dal).DeleteCommand.Transaction = dal.Transaction;
                // The Id is bound under the LocalText638 parameter name to the adapter's
                // DeleteCommand, which runs directly inside the transaction and is not driven by
                // DataAdapter.Update.
                DbAdapterHelper.AddValueParameter(((AdapterBase)dal).DeleteCommand, StringTable.LocalText638(), RecordHelper.ToDbValue(id));
                ((AdapterBase)dal).DeleteCommand.ExecuteNonQuery();
                dal.Transaction.Commit();
                return true;
            }
            catch (Exception ex)
            {
                dal.Transaction.Rollback();
                throw new DataAccessException(StringTable.DeleteBulletinError(), ex);
            }
        }

        /// <summary>
        /// Возвращает даты собраний, предшествующих указанному
        /// </summary>
        public static IList ListBulletinDates(System.Guid id, System.Guid meetingId, ProcedureStage stage)
        {
            ArrayList dates = new ArrayList();
            // If the target Id is not among this meeting's bulletins of the given stage, the list
            // stays empty.
            BulletinDataSet loaded = FetchByMeetingType(meetingId, stage);
            if (loaded.Bulletin.Count > 0)
            {
                BulletinDataSet.CreditorMeetingRow[] matches = loaded.Bulletin.Where(r => r.Id == id).ToArray();
                if (matches.Count() > 0)
                {
                    BulletinDataSet.CreditorMeetingRow target = matches[0];
                    // Rows are walked in the order the query returned them, and the walk stops at
                    // the first row not earlier than the target. With the target on day 10 and
                    // rows dated days 1, 5, 10, 2, only days 1 and 5 are listed, and day 2 is
                    // never reached.
                    foreach (BulletinDataSet.CreditorMeetingRow row in loaded.Bulletin)
                    {
                        // A missing meeting date on either row is compared as BaseDate, the same
                        // value that is listed for it below.
                        if (DateTime.Compare(row.IsMeetingDateNull() ? CommonHelpers.BaseDate() : row.MeetingDate, target.IsMeetingDateNull() ? CommonHelpers.BaseDate() : target.MeetingDate) >= 0)
                            break;
                        string text;
                        if (!row.IsMeetingDateNull())
                            text = row.MeetingDate.ToShortDateString();
                        else
                            text = CommonHelpers.BaseDate().ToShortDateString();
                        dates.Add(text);
                    }
                }
            }
            return dates;
        }

        /// <summary>
        /// Возвращает список собраний указанного типа
        /// </summary>
        public static BulletinDataSet FetchByType(ProcedureStage meetingType)
        {
            try
            {
                AssemblyDataAdapter dal = new AssemblyDataAdapter(ref DbConnectionManager.Connection);
                // The meeting type goes in as an Int32 parameter on the command from
                // GetSelectAllByTypeForAgenda, which then becomes the adapter's select command for
                // Fill.
                DbAdapterHelper.AddParameter(dal.GetSelectAllByTypeForAgenda(), StringTable.MeetingTypeParameter(), (int)meetingType, DbType.Int32);
                BulletinDataSet ds = new BulletinDataSet();
                dal.DataAdapter.SelectCommand = dal.GetSelectAllByTypeForAgenda();
                dal.DataAdapter.Fill(ds);
                return ds;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.FetchForAgendaError(), ex);
            }
        }

        /// <summary>
        /// Создает строку из элементов списка через разделитель
        /// </summary>
        public static string JoinBulletins(BulletinDraft draft)
        {
            string result = string.Empty;
            string separator = StringTable.ListSeparator();
            int loopTo1 = checked(draft.Items.Count - 1);
            for (int i = 0; i <= loopTo1; i++)
            {
                // Every item but the last is followed by the separator, so items A, B, C become A,
                // separator, B, separator, C, with none at the end.
                if (i < checked(draft.Items.Count - 1))
                {
                    result = result + Conversions.ToString(draft.Items[i]) + separator;
                }
                else
                    result = result + Conversions.ToString(draft.Items[i]);
            }

            return result;
        }

        /// <summary>
        /// Возвращает тип выбранного собрания
        /// </summary>
        public static ProcedureStage ReadBulletinType(BulletinDataSet.CreditorMeetingRow row)
        {
            // A plain cast: a stored number with no matching ProcedureStage member still comes
            // back as that raw value.
            return (ProcedureStage)row.MeetingType;
        }

        /// <summary>
        /// Возвращает тип собрания по идентификатору
        /// </summary>
        public static ProcedureStage GetBulletinType(System.Guid id)
        {
            ProcedureStage stage;
            // A match runs the same query a second time to read the first row; with no rows,
            // Stage0 is used as the fallback.
            if (FetchByMeeting(id).Bulletin.Count > 0)
                stage = ReadBulletinType(FetchByMeeting(id).Bulletin[0]);
            else
                stage = ProcedureStage.Stage0;

            return stage;
        }

        /// <summary>
        /// Возвращает долю голосов кредитора по его id
        /// </summary>
        public static double CalculateBulletinValue(System.Guid meetingId, System.Guid creditorId, System.Guid memberId)
        {
            double value;
            // The bulletin is found from the meeting Id, and its MeetingDate is the date at which
            // the rate for memberId is worked out; with no bulletin the result is 0.
            BulletinDataSet.CreditorMeetingRow row = FindLatestBulletin(meetingId);
            if (row != null)
            {
                App.Reporting.SalesReport report = new App.Reporting.SalesReport(new Reporting.Assignment(meetingId, (IDbTransaction)null));
                value = report.CalculateRateForAccount(memberId, row.MeetingDate);
            }
            else
                value = 0d;

            return value;
        }

        public static int CountBulletinsSince(System.Guid meetingId, System.DateTime startTime, bool kind, IDbConnection connection = null)
        {
            int count;
            // The flag picks one of two loader methods; the connection is passed through
            // unchanged, including null.
            if (kind)
                count = DataAccess.DataSetLoader2.GetIntAtDateOnConnectionB(meetingId, startTime, connection);
            else
                count = DataAccess.DataSetLoader2.GetIntAtDateOnConnection(meetingId, startTime, connection);

            return count;
        }

        public static bool BulletinExists(System.Guid id)
        {
            try
            {
                AssemblyDataAdapter dal = new AssemblyDataAdapter(ref DbConnectionManager.Connection);
                System.Data.IDbCommand cmd = dal.CreateSelectByGuidCommand(id);
                using (cmd)
                {
                    object result = cmd.ExecuteScalar();
                    // Both a missing result and a database NULL are treated as false; any other
                    // scalar goes through the VB boolean conversion, so for example a non-zero
                    // number becomes true.
                    if ((result == null) || Microsoft.VisualBasic.Information.IsDBNull(result))
                        return false;
                    return Conversions.ToBoolean(result);
                }
            }

            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.CheckBulletinError(), ex);
            }

        }

        public static void SetBulletinActive(bool isActive, System.Guid id)
        {
            try
            {
                AssemblyDataAdapter dal = new AssemblyDataAdapter(ref DbConnectionManager.Connection);
                // The command from CreateSelectByFlagAndGuidCommand runs outside any transaction,
                // and its affected-row count is ignored, so an Id that matches nothing passes
                // silently.
                System.Data.IDbCommand cmd = dal.CreateSelectByFlagAndGuidCommand(isActive, id);
                using (cmd)
                {
                    cmd.ExecuteNonQuery();
                }

            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.SetActiveError(), ex);
            }

        }

        /// <summary>
        /// Holds editable bulletin fields in memory; nothing here reads or writes the database, and
        /// JoinBulletins uses its Items list.
        /// </summary>
        public class BulletinDraft
        {
            private System.Guid meetingId;
            private string title;
            private string summary;
            private string notes;
            private string customText;
            private string description;
            private bool isEnabled;
            private System.Collections.IList items;
            private BulletinTypes bulletinType;
            private System.Guid referenceId;
            private bool isVisible;
            private bool isLocked;

            /// <summary>
            /// The defaults are enabled, visible and locked, of type Bulletin1, with empty Guids,
            /// and Items is left null until a caller sets it.
            /// </summary>
            public BulletinDraft()
            {
                MeetingId = System.Guid.Empty;
                isEnabled = true;
                BulletinType = BulletinTypes.Bulletin1;
                referenceId = System.Guid.Empty;
                isVisible = true;
                IsLocked = true;
            }

            public System.Guid MeetingId
            {
                get { return meetingId; }
                set { meetingId = value; }
            }

            public string Title
            {
                get { return title; }
                set { title = value; }
            }

            public string Summary
            {
                get { return summary; }
                set { summary = value; }
            }

            public string Notes
            {
                get { return notes; }
                set { notes = value; }
            }

            /// <summary>
            /// Bulletin8 drafts show Description; every other type shows the write-only CustomText,
            /// which is empty once the draft has been disabled.
            /// </summary>
            public string DisplayText
            {
                get
                {
                    string text;
                    if (BulletinType == BulletinTypes.Bulletin8)
                        text = Description;
                    else
                        text = customText;
                    return text;
                }
            }

            /// <summary>
            /// Write-only: the value can be read back only through DisplayText, and only for types
            /// other than Bulletin8.
            /// </summary>
            public string CustomText
            {
                set { customText = value; }
            }

            public string Description
            {
                get { return description; }
                set { description = value; }
            }

            public bool IsEnabled
            {
                get { return isEnabled; }
                set
                {
                    isEnabled = value;
                    // Disabling clears the custom text, and enabling again does not restore it, so
                    // it has to be set again afterwards.
                    if (!isEnabled)
                        CustomText = string.Empty;
                }
            }

            public System.Collections.IList Items
            {
                get { return items; }
                set { items = value; }
            }

            public BulletinTypes BulletinType
            {
                get { return bulletinType; }
                set { bulletinType = value; }
            }

            public System.Guid ReferenceId
            {
                get { return referenceId; }
                set { referenceId = value; }
            }

            public bool IsVisible
            {
                get { return isVisible; }
                set { isVisible = value; }
            }

            public bool IsLocked
            {
                get { return isLocked; }
                set { isLocked = value; }
            }
        }
    }
}
