/*
 * Reads and writes procedure rows kept in a ManagerProcedureDataSet, mostly through a
 * RegistryAdapter opened on the shared DbConnectionManager.Connection. Several write methods take
 * an optional IDbTransaction. InsertBooking, UpdateBookingDetails and DeleteBookingCascade begin,
 * commit and roll back their own ReadCommitted transaction when none is passed, and leave that to
 * the caller when one is. Methods with no transaction parameter, such as UpdateByKind, SetEndDate
 * and SaveChanges, always run in a transaction of their own. FindBookingId turns a three-GUID key
 * into a booking id, which ApplyBooking and DeleteBookingCascade use to remove dependent data
 * before deleting the row itself. Errors caught here are rethrown as DataAccessException with a
 * StringTable message, except that DeleteBookingCascade rethrows IOException unchanged.
 */
using System;
using System.Data;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using AmaCore;
using App.Data;
using App.Data2;
using App.Data4;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using Microsoft.VisualBasic.CompilerServices;

namespace DataSync
{
    [ComVisible(true)]
    public partial class ProcedureService
    {
        /// <summary>
        /// Shared by every caller. ApplyBooking writes one info entry here after each deletion,
        /// formatted with the debtor text, the record name and the booking id.
        /// </summary>
        public static log4net.ILog Log = log4net.LogManager.GetLogger(typeof(ProcedureService));
        /// <summary>
        /// LoadBookingRecords writes a warning here on every call. The warning names this class and
        /// the three key GUIDs it was given.
        /// </summary>
        private static log4net.ILog AuditLogger = AmaCore.LogFactory.A();
        private static object SyncRoot = new object();

        /// <summary>
        /// Every member shown is static, so an instance holds no state, including one created
        /// through COM under the ComVisible attribute.
        /// </summary>
        public ProcedureService()
        {
        }

        /// <summary>
        /// Gets a row from dataSet.A through aW and stamps it with a fresh GUID in
        /// IdentifierValue4. InsertBooking later reads that value back and returns it as the new
        /// booking id.
        /// </summary>
        public static ManagerProcedureDataSet.ManagerProcedureRow NewBookingRow(ManagerProcedureDataSet dataSet)
        {
            ManagerProcedureDataSet.ManagerProcedureRow row = dataSet.A.aW();
            // The id is assigned on the client, so it is known before any insert.
            // UpdateBookingFields binds this column as its final parameter, and
            // DeleteBookingCascade compares it with the id from FindBookingId.
            row.IdentifierValue4 = Guid.NewGuid();
            return row;
        }

        /// <summary>
        /// Saves the added rows of dataSet, then uses the same transaction to create process
        /// actions, an optional GUID link and appointments for the first added row. It returns that
        /// row's IdentifierValue4. With transaction null it begins and commits its own transaction;
        /// otherwise the caller decides whether to commit or roll back.
        /// </summary>
        public static Guid InsertBooking(ManagerProcedureDataSet dataSet, GARTARO.Domain.User user, IDbTransaction transaction = null)
        {
            // The adapter is created outside the try so that the catch block can still reach
            // adapter.Transaction.
            RegistryAdapter adapter = new RegistryAdapter(ref DbConnectionManager.Connection);
            Guid id;
            try
            {
                // Only the first row's a value is read here, and it selects the processes. An
                // empty table throws at this point, before any transaction is begun, and the catch
                // wraps the error.
                ManagerProcedureDataSet.ManagerProcedureRow first = dataSet.A[0];
                // The processes are read with the caller's transaction, which may be null, because
                // the adapter's own transaction has not been started yet.
                var processes = ProcessRepository.GetByIdInTransaction(first.a, transaction);
                if (transaction == null)
                {
                    adapter.Transaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    adapter.Transaction = transaction;
                }
                // The insert command has to carry the transaction explicitly. Without it, Update
                // would run outside the transaction that the actions and appointments use.
                adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
                // The added rows are captured before Update, because a successful Update normally
                // accepts them and a later GetChanges would return null. If no row is in the Added
                // state, GetChanges returns null, changes[0] throws, and the error surfaces as
                // DataAccessException.
                ManagerProcedureDataSet.ManagerProcedureDataTable changes = (ManagerProcedureDataSet.ManagerProcedureDataTable)dataSet.A.GetChanges(DataRowState.Added);
                ManagerProcedureDataSet.ManagerProcedureRow added = changes[0];
                adapter.DataAdapter.Update(dataSet);
                // The id is read from the copied row returned by GetChanges. It carries the same
                // IdentifierValue4 that NewBookingRow assigned.
                id = added.IdentifierValue4;
                // Process actions are created against the new id inside the same transaction, so
                // they roll back together with the row.
                ActionRepository.InsertProcessActions(adapter.Transaction, processes, id);
                if (FeatureFlags.IsFeatureEnabled)
                {
                    // A link for added.A and added.B is written only if none exists yet, which
                    // avoids a duplicate link when a second booking shares the pair.
                    if (!GuidLinkStore.LinkExists(added.A, added.B, adapter.Transaction))
                    {
                        GuidLinkStore.SaveTable(adapter.Transaction, changes);
                    }
                }
                AppointmentService.CreateAppointmentsForActionSet(added, processes, user, adapter.Transaction);
                // A transaction passed in by the caller is never committed here; the caller owns
                // it.
                if (transaction == null)
                {
                    adapter.Transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                // The rollback likewise applies only to the transaction this method began. The
                // null-conditional call covers a failure that happens before that transaction is
                // assigned.
                if (transaction == null)
                {
                    adapter.Transaction?.Rollback();
                }
                throw new DataAccessException(StringTable.aMp(), ex);
            }
            return id;
        }

        /// <summary>
        /// Writes only the modified rows of dataSet. When the feature flag is on,
        /// UpdateCommandEnterprise is used as the update command; otherwise the adapter's default
        /// command is kept.
        /// </summary>
        public static void UpdateBookings(ManagerProcedureDataSet dataSet, IDbTransaction transaction = null)
        {
            RegistryAdapter adapter = null;
            try
            {
                adapter = new RegistryAdapter(ref DbConnectionManager.Connection);
                if (transaction != null)
                {
                    adapter.Transaction = transaction;
                }
                else
                {
                    adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                if (FeatureFlags.IsFeatureEnabled)
                {
                    // The command is swapped before its transaction is set on the next line, so
                    // whichever command is chosen runs inside adapter.Transaction.
                    adapter.DataAdapter.UpdateCommand = adapter.UpdateCommandEnterprise;
                }
                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                // If no row is modified, GetChanges returns null, Update throws on the null
                // argument, and the catch reports the error as DataAccessException.
                adapter.DataAdapter.Update(dataSet.GetChanges(DataRowState.Modified));
                if (transaction == null)
                {
                    adapter.Transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                adapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.aMQ(), ex);
            }
        }

        /// <summary>
        /// Binds five parameters to UpdateMassMediaCommand and runs it once: firstText, secondText,
        /// the last deposit date, referenceId and procedureId. The transaction handling matches
        /// InsertBooking: the method begins its own transaction only when transaction is null.
        /// </summary>
        public static void UpdateBookingDetails(Guid procedureId, string firstText, string secondText, DateTime? lastDepositDate, Guid referenceId, IDbTransaction transaction = null)
        {
            RegistryAdapter adapter = null;
            try
            {
                adapter = new RegistryAdapter(ref DbConnectionManager.Connection);
                if (transaction == null)
                {
                    adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    adapter.Transaction = transaction;
                }
                // The transaction is set before the parameters are added and before execution, so
                // the command runs in either the caller's transaction or the new one.
                adapter.UpdateMassMediaCommand.Transaction = adapter.Transaction;
                DbAdapterHelper.AddParameter(adapter.UpdateMassMediaCommand, StringTable.aMq(), firstText, DbType.String);
                DbAdapterHelper.AddParameter(adapter.UpdateMassMediaCommand, StringTable.aMR(), secondText, DbType.String);
                // A null lastDepositDate is sent as DBNull.Value rather than a default DateTime,
                // so the column receives a database NULL.
                DbAdapterHelper.AddParameter(adapter.UpdateMassMediaCommand, StringTable.yN(), !lastDepositDate.HasValue ? DBNull.Value : (object)lastDepositDate, DbType.DateTime);
                DbAdapterHelper.AddParameter(adapter.UpdateMassMediaCommand, StringTable.aMr(), referenceId, DbType.Guid);
                DbAdapterHelper.AddParameter(adapter.UpdateMassMediaCommand, StringTable.LocalText644(), procedureId, DbType.Guid);
                adapter.UpdateMassMediaCommand.ExecuteNonQuery();
                if (transaction == null)
                {
                    adapter.Transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                if (transaction == null)
                {
                    adapter.Transaction?.Rollback();
                }
                throw new DataAccessException(StringTable.aMS(), ex);
            }
        }

        /// <summary>
        /// Builds the command text from StringTable fragments, adding one parameter for each
        /// fragment, with all values taken from the first row of dataSet.A. IdentifierValue4 is
        /// bound last. The command runs in the caller's transaction, or in none when transaction is
        /// null. This method never begins or commits a transaction itself.
        /// </summary>
        public static void UpdateBookingFields(ManagerProcedureDataSet dataSet, IDbTransaction transaction = null)
        {
            RegistryAdapter adapter = null;
            try
            {
                adapter = new RegistryAdapter(ref DbConnectionManager.Connection);
                // A fresh command replaces the adapter's update command, so the parameters added
                // below are the only ones it carries.
                adapter.DataAdapter.UpdateCommand = adapter.Connection.CreateCommand();
                IDbCommand command = adapter.DataAdapter.UpdateCommand;
                command.Transaction = transaction;
                // Only row 0 is written. An empty table throws here, and the error is reported
                // through the catch.
                ManagerProcedureDataSet.ManagerProcedureRow row = dataSet.A[0];
                StringBuilder sql = new StringBuilder();
                sql.Append(StringTable.aMs());
                sql.Append(StringTable.aMT());
                DbAdapterHelper.AddValueParameter(command, StringTable.aMt(), row.DateValue1);
                sql.Append(StringTable.aMU());
                DbAdapterHelper.AddValueParameter(command, StringTable.aMu(), row.DateValue2);
                sql.Append(StringTable.aMV());
                DbAdapterHelper.AddValueParameter(command, StringTable.wK(), row.IdentifierValue2);
                sql.Append(StringTable.aMv());
                DbAdapterHelper.AddValueParameter(command, StringTable.aMW(), row.DateValue3);
                sql.Append(StringTable.aMw());
                DbAdapterHelper.AddValueParameter(command, StringTable.aMX(), row.IdentifierValue7);
                sql.Append(StringTable.aMx());
                DbAdapterHelper.AddValueParameter(command, StringTable.aMY(), row.f);
                sql.Append(StringTable.aMy());
                DbAdapterHelper.AddValueParameter(command, StringTable.aMZ(), row.G);
                sql.Append(StringTable.aMz());
                DbAdapterHelper.AddValueParameter(command, StringTable.amA(), row.TextValue5);
                sql.Append(StringTable.ama());
                DbAdapterHelper.AddValueParameter(command, StringTable.amB(), row.DateValue6);
                // The DateValue13 fragment and its parameter are added only when IsColumn36Null()
                // returns false. Both are skipped together, which keeps the text and the parameter
                // list in step.
                if (!row.IsColumn36Null())
                {
                    sql.Append(StringTable.amb());
                    DbAdapterHelper.AddValueParameter(command, StringTable.amC(), row.DateValue13);
                }
                // The same rule applies here: DateValue14 is included only when IsColumn37Null()
                // returns false.
                if (!row.IsColumn37Null())
                {
                    sql.Append(StringTable.amc());
                    DbAdapterHelper.AddValueParameter(command, StringTable.amD(), row.DateValue14);
                }
                sql.Append(StringTable.amd());
                DbAdapterHelper.AddValueParameter(command, StringTable.amE(), row.AmountValue1);
                sql.Append(StringTable.ame());
                DbAdapterHelper.AddValueParameter(command, StringTable.amF(), row.DateValue7);
                // ShortValue1 is included only when Bh() returns false, and ShortValue2 below only
                // when Bi() returns false. Each time the fragment and the parameter are added or
                // skipped as a pair.
                if (!row.Bh())
                {
                    sql.Append(StringTable.amf());
                    DbAdapterHelper.AddValueParameter(command, StringTable.amG(), row.ShortValue1);
                }
                if (!row.Bi())
                {
                    sql.Append(StringTable.amg());
                    DbAdapterHelper.AddValueParameter(command, StringTable.amH(), row.ShortValue2);
                }
                sql.Append(StringTable.amh());
                DbAdapterHelper.AddValueParameter(command, StringTable.CachedString746(), row.A);
                sql.Append(StringTable.amI());
                DbAdapterHelper.AddValueParameter(command, StringTable.VX(), row.a);
                sql.Append(StringTable.ami());
                DbAdapterHelper.AddValueParameter(command, StringTable.vf(), row.B);
                sql.Append(StringTable.amJ());
                // The text is assigned only after the last fragment, amJ, has been appended. The
                // final parameter is then bound to the row's IdentifierValue4.
                command.CommandText = sql.ToString();
                DbAdapterHelper.AddValueParameter(command, StringTable.LocalText649(), row.IdentifierValue4);
                command.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                // Both null-conditionals are needed because the adapter may not exist yet and no
                // transaction is assigned to it in this method.
                adapter?.Transaction?.Rollback();
                throw new DataAccessException(StringTable.aMQ(), ex);
            }
        }

        /// <summary>
        /// Writes the modified rows through an AuctionDataAdapter. Its SelectCommand serves as the
        /// update command, or its InsertCommand when the feature flag is on. Transaction ownership
        /// follows the same null test used in UpdateBookings.
        /// </summary>
        public static void UpdateTransfers(ManagerProcedureDataSet dataSet, IDbTransaction transaction = null)
        {
            AuctionDataAdapter adapter = null;
            try
            {
                adapter = new AuctionDataAdapter(ref DbConnectionManager.Connection);
                if (transaction != null)
                {
                    adapter.Transaction = transaction;
                }
                else
                {
                    adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                adapter.DataAdapter.UpdateCommand = adapter.SelectCommand;
                if (FeatureFlags.IsFeatureEnabled)
                {
                    adapter.DataAdapter.UpdateCommand = adapter.InsertCommand;
                }
                // The transaction is attached after the command has been chosen, so the
                // flag-selected command is the one enlisted.
                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                adapter.DataAdapter.Update(dataSet.GetChanges(DataRowState.Modified));
                adapter.DataAdapter.UpdateCommand.ExecuteNonQuery();
                if (transaction == null)
                {
                    adapter.Transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                adapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.amj(), ex);
            }
        }

        /// <summary>
        /// Writes text for procedureId with a command built from three StringTable fragments. It
        /// uses the caller's transaction, or none when transaction is null, and never commits.
        /// </summary>
        public static void SetNoteText(Guid procedureId, string text, IDbTransaction transaction = null)
        {
            RegistryAdapter adapter = null;
            try
            {
                adapter = new RegistryAdapter(ref DbConnectionManager.Connection);
                adapter.DataAdapter.UpdateCommand = adapter.Connection.CreateCommand();
                adapter.DataAdapter.UpdateCommand.Transaction = transaction;
                StringBuilder sql = new StringBuilder();
                sql.Append(StringTable.aMs());
                sql.Append(StringTable.amK());
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.amk(), text);
                // amJ closes the text here as it does in UpdateBookingFields. In both methods it
                // is followed by the LocalText649 parameter holding the id.
                sql.Append(StringTable.amJ());
                adapter.DataAdapter.UpdateCommand.CommandText = sql.ToString();
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.LocalText649(), procedureId);
                adapter.DataAdapter.UpdateCommand.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                adapter?.Transaction?.Rollback();
                throw new DataAccessException(StringTable.aMQ(), ex);
            }
        }

        /// <summary>
        /// Stores infoAboutDeposit as a JSON string together with a separate finished flag, both
        /// for procedureId. A null infoAboutDeposit writes DBNull for the JSON and false for the
        /// flag.
        /// </summary>
        public static void SaveDepositInfo(Guid procedureId, OBVEVO.Domain.ManagerProcedure.InfoAboutDeposit infoAboutDeposit, IDbTransaction transaction = null)
        {
            RegistryAdapter adapter = null;
            try
            {
                adapter = new RegistryAdapter(ref DbConnectionManager.Connection);
                adapter.DataAdapter.UpdateCommand = adapter.Connection.CreateCommand();
                adapter.DataAdapter.UpdateCommand.Transaction = transaction;
                StringBuilder sql = new StringBuilder();
                sql.Append(StringTable.aMs());
                sql.Append(StringTable.amL());
                if (infoAboutDeposit != null)
                {
                    // Newtonsoft.Json serializes the whole object, so the stored text follows the
                    // public shape of InfoAboutDeposit.
                    DbAdapterHelper.AddParameter(adapter.DataAdapter.UpdateCommand, StringTable.aml(), Newtonsoft.Json.JsonConvert.SerializeObject(infoAboutDeposit), DbType.String);
                }
                else
                {
                    DbAdapterHelper.AddParameter(adapter.DataAdapter.UpdateCommand, StringTable.aml(), DBNull.Value, DbType.String);
                }
                sql.Append(StringTable.amM());
                // The && short-circuits, so a null infoAboutDeposit yields false without touching
                // IsDepositActionsFinished.
                DbAdapterHelper.AddParameter(adapter.DataAdapter.UpdateCommand, StringTable.amm(), infoAboutDeposit != null && infoAboutDeposit.IsDepositActionsFinished, DbType.Boolean);
                sql.Append(StringTable.amN());
                adapter.DataAdapter.UpdateCommand.CommandText = sql.ToString();
                DbAdapterHelper.AddParameter(adapter.DataAdapter.UpdateCommand, StringTable.LocalText649(), procedureId, DbType.Guid);
                adapter.DataAdapter.UpdateCommand.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                // The catch only wraps the error. No rollback is attempted, because the
                // transaction belongs to the caller or is null.
                throw new DataAccessException(StringTable.aMQ(), ex);
            }
        }

        /// <summary>
        /// Writes value through one of four adapter commands chosen by stage, for the row keyed by
        /// firstId, secondId and thirdId. The method always runs in its own committed transaction.
        /// </summary>
        public static void UpdateByKind(Guid firstId, Guid secondId, Guid thirdId, Guid value, ProcedureStage stage)
        {
            RegistryAdapter adapter = null;
            try
            {
                adapter = new RegistryAdapter(ref DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                // This assignment is the fallback for any stage the switch does not list. In that
                // case no value parameter is added and only the three ids are bound.
                IDbCommand command = adapter.SetCurrentAssemblyIdCommand;
                switch (stage)
                {
                    // Stage0 and Stage1 share one command and one parameter name. Each other stage
                    // has its own command and its own parameter name.
                    case ProcedureStage.Stage0:
                    case ProcedureStage.Stage1:
                        command = adapter.SetCurrentAssemblyIdCommand;
                        DbAdapterHelper.AddValueParameter(command, StringTable.aET(), RecordHelper.ToDbValue(value));
                        break;
                    case ProcedureStage.Stage2:
                        command = adapter.SetCurrentCommAssemblyIdCommand;
                        DbAdapterHelper.AddValueParameter(command, StringTable.amn(), RecordHelper.ToDbValue(value));
                        break;
                    case ProcedureStage.Stage3:
                        command = adapter.SetCurrentWorkerAssemblyIdCommand;
                        DbAdapterHelper.AddValueParameter(command, StringTable.amO(), RecordHelper.ToDbValue(value));
                        break;
                    case ProcedureStage.Stage4:
                        command = adapter.SetCurrentBuilderAssemblyIdCommand;
                        DbAdapterHelper.AddValueParameter(command, StringTable.amo(), RecordHelper.ToDbValue(value));
                        break;
                }
                // The transaction is set after the switch because the command object is not known
                // until then.
                command.Transaction = adapter.Transaction;
                DbAdapterHelper.AddValueParameter(command, StringTable.CachedString746(), RecordHelper.ToDbValue(firstId));
                DbAdapterHelper.AddValueParameter(command, StringTable.VX(), RecordHelper.ToDbValue(secondId));
                DbAdapterHelper.AddValueParameter(command, StringTable.vf(), RecordHelper.ToDbValue(thirdId));
                command.ExecuteNonQuery();
                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                adapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.amP(), ex);
            }
        }

        /// <summary>
        /// Sets a date for the row keyed by the three ids, using the builder-date command when
        /// isFromReserves is true and the plain date command otherwise.
        /// </summary>
        public static void SetEndDate(Guid firstId, Guid secondId, Guid thirdId, DateTime dateTime, bool isFromReserves = false)
        {
            RegistryAdapter adapter = null;
            try
            {
                adapter = new RegistryAdapter(ref DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                IDbCommand command;
                if (isFromReserves)
                {
                    command = adapter.SetCurrentAssemblyBuilderDateCommand;
                }
                else
                {
                    command = adapter.SetCurrentAssemblyDateCommand;
                }
                command.Transaction = adapter.Transaction;
                // Dates whose year is not after the year of BaseDate are written as DBNull. For
                // example, if BaseDate falls in year Y, both DateTime.MinValue and any date in Y
                // store NULL, while a date in Y+1 is stored.
                if (dateTime.Year <= CommonHelpers.BaseDate().Year)
                {
                    DbAdapterHelper.AddValueParameter(command, StringTable.abl(), DBNull.Value);
                }
                else
                {
                    // Only the date part is stored; .Date sets the time to midnight.
                    DbAdapterHelper.AddValueParameter(command, StringTable.abl(), RecordHelper.ToDbValue(dateTime.Date));
                }
                DbAdapterHelper.AddValueParameter(command, StringTable.CachedString746(), RecordHelper.ToDbValue(firstId));
                DbAdapterHelper.AddValueParameter(command, StringTable.VX(), RecordHelper.ToDbValue(secondId));
                DbAdapterHelper.AddValueParameter(command, StringTable.vf(), RecordHelper.ToDbValue(thirdId));
                command.ExecuteNonQuery();
                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                adapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.amP(), ex);
            }
        }

        /// <summary>
        /// Writes referenceId to procedureId through SetOpenProcCourtDocIdCommand, inside a
        /// transaction that this method begins and commits.
        /// </summary>
        public static void UpdateOwnerReference(Guid procedureId, Guid referenceId)
        {
            RegistryAdapter adapter = null;
            try
            {
                adapter = new RegistryAdapter(ref DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                IDbCommand command = adapter.SetOpenProcCourtDocIdCommand;
                command.Transaction = adapter.Transaction;
                DbAdapterHelper.AddValueParameter(command, StringTable.amp(), RecordHelper.ToDbValue(referenceId));
                DbAdapterHelper.AddValueParameter(command, StringTable.LocalText649(), RecordHelper.ToDbValue(procedureId));
                command.ExecuteNonQuery();
                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                adapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.aMQ(), ex);
            }
        }

        /// <summary>
        /// Saves the modified rows of dataSet with UpdateLastRegistryDatesCommand as the update
        /// command, inside a transaction this method owns.
        /// </summary>
        public static void SaveChanges(ManagerProcedureDataSet dataSet)
        {
            RegistryAdapter adapter = null;
            try
            {
                adapter = new RegistryAdapter(ref DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.DataAdapter.UpdateCommand = adapter.UpdateLastRegistryDatesCommand;
                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                adapter.DataAdapter.Update(dataSet.GetChanges(DataRowState.Modified));
                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                adapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.aMQ(), ex);
            }
        }

        /// <summary>
        /// Runs ApplyBooking inside a new transaction and commits it only if every delete in
        /// ApplyBooking succeeds.
        /// </summary>
        public static void ProcessBooking(Guid firstId, Guid secondId, Guid thirdId)
        {
            IDbTransaction transaction = null;
            try
            {
                transaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                RegistryAdapter adapter = new RegistryAdapter(ref DbConnectionManager.Connection);
                ApplyBooking(firstId, secondId, thirdId, transaction, adapter);
                transaction.Commit();
            }
            catch (Exception ex)
            {
                transaction.Rollback();
                throw new DataAccessException(StringTable.amQ(), ex);
            }
        }

        /// <summary>
        /// Counts the rows that still match firstId and thirdId and converts the scalar result to
        /// long. ApplyBooking calls it after its delete, so the row just removed is no longer
        /// counted.
        /// </summary>
        private static long CountLinks(Guid firstId, Guid thirdId, IDbTransaction transaction, RegistryAdapter adapter)
        {
            try
            {
                adapter.SelectManagerDeptorCountCommand.Transaction = transaction;
                DbAdapterHelper.AddValueParameter(adapter.SelectManagerDeptorCountCommand, StringTable.CachedString746(), firstId);
                DbAdapterHelper.AddValueParameter(adapter.SelectManagerDeptorCountCommand, StringTable.vf(), thirdId);
                return Conversions.ToLong(adapter.SelectManagerDeptorCountCommand.ExecuteScalar());
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.amq(), ex);
            }
        }

        /// <summary>
        /// Removes the booking found through the three ids. It first deletes dependent data keyed
        /// by bookingId, then the row itself with DeleteCommand. Every step uses the transaction it
        /// is given and never commits.
        /// </summary>
        private static void ApplyBooking(Guid firstId, Guid secondId, Guid thirdId, IDbTransaction transaction, RegistryAdapter adapter)
        {
            // The debtor text and record name are read before anything is deleted, so the log
            // entry at the end can still name them.
            string debtorText = DebtorRepository.GetDebtorField(thirdId, (DebtorTable)null, transaction);
            string recordName = RecordQueries.GetNameById(secondId, transaction);
            // If no booking matches, bookingId is Guid.Empty, and that value is what the following
            // delete calls receive.
            Guid bookingId = FindBookingId(firstId, secondId, thirdId, transaction);
            DataGateway.ExecuteForEachId(bookingId, transaction);
            LedgerRepository.DeleteEntriesByIds(bookingId, transaction);
            AmountQueries.DeleteEachClaim(bookingId, transaction);
            DataSetLoader2.DeleteIds(bookingId, transaction);
            RecordDeleter.Delete(bookingId, transaction.Connection, transaction);
            ((AdapterBase)adapter).DeleteCommand.Transaction = transaction;
            // DeleteCommand is keyed by the three ids rather than by bookingId, bound under the
            // same parameter names that FindBookingId uses.
            DbAdapterHelper.AddValueParameter(((AdapterBase)adapter).DeleteCommand, StringTable.CachedString746(), RecordHelper.ToDbValue(firstId));
            DbAdapterHelper.AddValueParameter(((AdapterBase)adapter).DeleteCommand, StringTable.VX(), RecordHelper.ToDbValue(secondId));
            DbAdapterHelper.AddValueParameter(((AdapterBase)adapter).DeleteCommand, StringTable.vf(), RecordHelper.ToDbValue(thirdId));
            ((AdapterBase)adapter).DeleteCommand.ExecuteNonQuery();
            // Thanks to the && short-circuit, links are counted only when the flag is on. The link
            // for firstId and thirdId is dropped only after the last row referencing the pair has
            // been deleted.
            if (FeatureFlags.IsFeatureEnabled && CountLinks(firstId, thirdId, transaction, adapter) == 0L)
            {
                GuidLinkStore.DeleteLink(firstId, thirdId, transaction);
            }
            Log.InfoFormat(StringTable.amR(), debtorText, recordName, bookingId);
        }

        /// <summary>
        /// Removes a booking with everything attached to it: mail and document rows for each
        /// record, custom item groups, the document folder on disk and the message flag. It then
        /// calls ApplyBooking for the remaining deletes. It owns the transaction only when
        /// transaction is null.
        /// </summary>
        public static void DeleteBookingCascade(Guid firstId, Guid secondId, Guid thirdId, IDbTransaction transaction = null)
        {
            IDbTransaction activeTransaction = null;
            try
            {
                // All three adapters are built on the shared connection, which lets their commands
                // join activeTransaction.
                RegistryAdapter adapter = new RegistryAdapter(ref DbConnectionManager.Connection);
                MailRegistryAdapter mailAdapter = new MailRegistryAdapter(ref DbConnectionManager.Connection);
                DocumentTableAdapter documentAdapter = new DocumentTableAdapter(ref DbConnectionManager.Connection);
                if (transaction == null)
                {
                    activeTransaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    activeTransaction = transaction;
                }
                // Every later step keys on this id. Running the lookup in activeTransaction means
                // uncommitted rows from the caller's transaction are visible to it.
                Guid bookingId = FindBookingId(firstId, secondId, thirdId, activeTransaction);
                var records = RecordGateway.LoadRecordsInTransaction(bookingId, activeTransaction);
                mailAdapter.DeleteByOriginalDocumentCommand.Transaction = activeTransaction;
                documentAdapter.DeleteCommand.Transaction = activeTransaction;
                // Two deletes run for each record, keyed by record.A. Parameters are cleared first
                // because the same command objects are reused, and the previous record's parameter
                // would otherwise remain.
                foreach (var record in records.A)
                {
                    mailAdapter.DeleteByOriginalDocumentCommand.Parameters.Clear();
                    DbAdapterHelper.AddValueParameter(mailAdapter.DeleteByOriginalDocumentCommand, StringTable.aJr(), RecordHelper.ToDbValue(record.A));
                    mailAdapter.DeleteByOriginalDocumentCommand.ExecuteNonQuery();
                    documentAdapter.DeleteCommand.Parameters.Clear();
                    DbAdapterHelper.AddValueParameter(documentAdapter.DeleteCommand, StringTable.aJr(), RecordHelper.ToDbValue(record.A));
                    documentAdapter.DeleteCommand.ExecuteNonQuery();
                }
                adapter.DeleteCustomItemGroupsCommand.Transaction = activeTransaction;
                DbAdapterHelper.AddValueParameter(adapter.DeleteCustomItemGroupsCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(bookingId));
                adapter.DeleteCustomItemGroupsCommand.ExecuteNonQuery();
                // The folder is located while the database rows still exist. It is deleted before
                // the transaction commits, and a later rollback does not restore it.
                string folder = DocumentPaths.GetDocumentPath(firstId, thirdId, secondId, activeTransaction);
                if (Directory.Exists(folder))
                {
                    // Read-only files make a recursive Directory.Delete fail, so every matching
                    // file under the folder is reset to Normal first.
                    FileInfo[] files = new DirectoryInfo(folder).GetFiles(StringTable.Oc(), SearchOption.AllDirectories);
                    foreach (FileInfo file in files)
                    {
                        file.Attributes = FileAttributes.Normal;
                    }
                    Directory.Delete(folder, true);
                }
                ManagerProcedureDataSet procedures = LoadInTransaction(thirdId, activeTransaction, (IDbConnection)null);
                // The message flag for thirdId is cleared only when this booking is the single
                // procedure row loaded for it. With two or more rows, the flag is left unchanged.
                if (procedures.A.RowCount == 1 && procedures.A[0].IdentifierValue4 == bookingId)
                {
                    EfrsbMessageStore.SetMessageFlagInTransaction(thirdId, false, activeTransaction);
                }
                ApplyBooking(firstId, secondId, thirdId, activeTransaction, adapter);
                if (transaction == null)
                {
                    activeTransaction.Commit();
                }
            }
            catch (IOException)
            {
                if (transaction == null)
                {
                    activeTransaction.Rollback();
                }
                throw;
            }
            catch (Exception ex)
            {
                if (transaction == null)
                {
                    activeTransaction.Rollback();
                }
                throw new DataAccessException(StringTable.amr(), ex);
            }
        }

        /// <summary>
        /// Loads every row through SecondaryCommand into a new data set and runs UpdateStatuses on
        /// the result before returning it. A null connection falls back to the shared one.
        /// </summary>
        public static ManagerProcedureDataSet LoadAll(IDbConnection connection = null)
        {
            if (connection == null)
            {
                connection = DbConnectionManager.Connection;
            }
            try
            {
                RegistryAdapter adapter = new RegistryAdapter(ref connection);
                ManagerProcedureDataSet dataSet = new ManagerProcedureDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
                adapter.DataAdapter.Fill(dataSet);
                UpdateStatuses(dataSet);
                return dataSet;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.amS(), ex);
            }
        }

        /// <summary>
        /// Same as LoadAll, except that flag true switches the fill to SelectCommand instead of
        /// SecondaryCommand.
        /// </summary>
        public static ManagerProcedureDataSet LoadAllWithOptions(bool flag, IDbConnection connection = null)
        {
            if (connection == null)
            {
                connection = DbConnectionManager.Connection;
            }
            try
            {
                RegistryAdapter adapter = new RegistryAdapter(ref connection);
                ManagerProcedureDataSet dataSet = new ManagerProcedureDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
                if (flag)
                {
                    adapter.DataAdapter.SelectCommand = adapter.SelectCommand;
                }
                adapter.DataAdapter.Fill(dataSet);
                UpdateStatuses(dataSet);
                return dataSet;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.amS(), ex);
            }
        }

        /// <summary>
        /// Runs LoadAll and passes its result to ResolveDocumentSet together with flag. A
        /// DataAccessException from LoadAll is wrapped once more here.
        /// </summary>
        public static ManagerProcedureDataSet LoadBookings(bool flag, IDbConnection connection = null)
        {
            try
            {
                ManagerProcedureDataSet dataSet = LoadAll(connection);
                return ResolveDocumentSet(flag, dataSet);
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.amS(), ex);
            }
        }

        /// <summary>
        /// Returns the scalar from SelectCountClosed as an int, and 0 when the database returns
        /// DBNull.
        /// </summary>
        public static int CountRows(IDbConnection connection)
        {
            try
            {
                object result = new RegistryAdapter(ref connection).SelectCountClosed.ExecuteScalar();
                if (result is DBNull)
                {
                    return 0;
                }
                return Conversions.ToInteger(result);
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.ams(), ex);
            }
        }

        /// <summary>
        /// Looks up the booking id for the three GUIDs with a single scalar query. A missing row,
        /// whether it comes back as DBNull or null, yields Guid.Empty rather than an error, so
        /// callers must check for Guid.Empty themselves.
        /// </summary>
        public static Guid FindBookingId(Guid firstId, Guid secondId, Guid thirdId, IDbTransaction transaction = null)
        {
            RegistryAdapter adapter = new RegistryAdapter(ref DbConnectionManager.Connection);
            try
            {
                // The command joins the transaction only when one is given; otherwise it runs
                // without a transaction on the shared connection.
                if (transaction != null)
                {
                    adapter.SelectManProcIDCommand.Transaction = transaction;
                }
                DbAdapterHelper.AddValueParameter(adapter.SelectManProcIDCommand, StringTable.CachedString746(), RecordHelper.ToDbValue(firstId));
                DbAdapterHelper.AddValueParameter(adapter.SelectManProcIDCommand, StringTable.VX(), RecordHelper.ToDbValue(secondId));
                DbAdapterHelper.AddValueParameter(adapter.SelectManProcIDCommand, StringTable.vf(), RecordHelper.ToDbValue(thirdId));
                object result = adapter.SelectManProcIDCommand.ExecuteScalar();
                if (result is DBNull || result == null)
                {
                    return Guid.Empty;
                }
                return (Guid)result;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.amT(), ex);
            }
        }

        /// <summary>
        /// Forwards to LoadBookingRecords with no connection and no transaction.
        /// </summary>
        public static ManagerProcedureDataSet LoadBooking(Guid firstId, Guid secondId, Guid thirdId)
        {
            return LoadBookingRecords(firstId, secondId, thirdId, null, null);
        }

        /// <summary>
        /// Forwards to LoadBookingRecords on the given connection, with no transaction.
        /// </summary>
        public static ManagerProcedureDataSet LoadBookingWithConnection(Guid firstId, Guid secondId, Guid thirdId, IDbConnection connection)
        {
            return LoadBookingRecords(firstId, secondId, thirdId, connection, null);
        }

        /// <summary>
        /// Forwards to LoadBookingRecords on the shared connection, inside the given transaction.
        /// </summary>
        public static ManagerProcedureDataSet LoadBookingInTransaction(Guid firstId, Guid secondId, Guid thirdId, IDbTransaction transaction)
        {
            return LoadBookingRecords(firstId, secondId, thirdId, null, transaction);
        }

        /// <summary>
        /// Fills a new data set using a select built for today's date. DateTime.Now.Date drops the
        /// time, so the command receives local midnight.
        /// </summary>
        public static ManagerProcedureDataSet LoadToday(IDbTransaction transaction = null)
        {
            ManagerProcedureDataSet dataSet = new ManagerProcedureDataSet();
            RegistryAdapter adapter = null;
            try
            {
                adapter = new RegistryAdapter(ref DbConnectionManager.Connection);
                adapter.DataAdapter.SelectCommand = adapter.CreateSelectByDateCommand(DateTime.Now.Date);
                adapter.DataAdapter.SelectCommand.Transaction = transaction;
                adapter.DataAdapter.Fill(dataSet);
                return dataSet;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.amt(), ex);
            }
        }

        /// <summary>
        /// Like LoadToday, but the select is built from today's date and ownerId together.
        /// </summary>
        public static ManagerProcedureDataSet LoadByOwner(Guid ownerId, IDbTransaction transaction = null)
        {
            ManagerProcedureDataSet dataSet = new ManagerProcedureDataSet();
            RegistryAdapter adapter = null;
            try
            {
                adapter = new RegistryAdapter(ref DbConnectionManager.Connection);
                adapter.DataAdapter.SelectCommand = adapter.CreateSelectByDateAndIdCommand(DateTime.Now.Date, ownerId);
                adapter.DataAdapter.SelectCommand.Transaction = transaction;
                adapter.DataAdapter.Fill(dataSet);
                return dataSet;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.amU(), ex);
            }
        }

        /// <summary>
        /// Loads the rows matching the three ids into a new data set. A null connection falls back
        /// to the shared one, and a transaction is attached only when given. Every call is logged
        /// as a warning through AuditLogger first.
        /// </summary>
        public static ManagerProcedureDataSet LoadBookingRecords(Guid firstId, Guid secondId, Guid thirdId, IDbConnection connection, IDbTransaction transaction)
        {
            AuditLogger.WarnFormat(StringTable.amu(), typeof(ProcedureService).Name, firstId, secondId, thirdId);
            if (connection == null)
            {
                connection = DbConnectionManager.Connection;
            }
            try
            {
                RegistryAdapter adapter = new RegistryAdapter(ref connection);
                if (transaction != null)
                {
                    adapter.DataAdapter.SelectCommand.Transaction = transaction;
                }
                ManagerProcedureDataSet dataSet = new ManagerProcedureDataSet();
                adapter.DataAdapter.SelectCommand = ((AdapterBase)adapter).SelectCommand;
                // The three ids are bound under the same parameter names used by FindBookingId and
                // the delete commands.
                DbAdapterHelper.AddValueParameter(((AdapterBase)adapter).SelectCommand, StringTable.CachedString746(), RecordHelper.ToDbValue(firstId));
                DbAdapterHelper.AddValueParameter(((AdapterBase)adapter).SelectCommand, StringTable.VX(), RecordHelper.ToDbValue(secondId));
                DbAdapterHelper.AddValueParameter(((AdapterBase)adapter).SelectCommand, StringTable.vf(), RecordHelper.ToDbValue(thirdId));
                adapter.DataAdapter.Fill(dataSet);
                return dataSet;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.amV(), ex);
            }
        }

        /// <summary>
        /// Forwards to LoadProcedure on the shared connection, with no transaction.
        /// </summary>
        public static ManagerProcedureDataSet LoadByIdentifier(Guid id)
        {
            return LoadProcedure(id, (IDbConnection)null, (IDbTransaction)null);
        }

        /// <summary>
        /// Forwards to LoadProcedure on the given connection, with no transaction.
        /// </summary>
        public static ManagerProcedureDataSet LoadByIdentifierOn(Guid id, IDbConnection connection)
        {
            return LoadProcedure(id, connection, (IDbTransaction)null);
        }

        /// <summary>
        /// Forwards to LoadProcedure with no connection, inside the given transaction.
        /// </summary>
        public static ManagerProcedureDataSet LoadByIdentifierInTransaction(Guid id, IDbTransaction transaction)
        {
            return LoadProcedure(id, (IDbConnection)null, transaction);
        }
    }
}
