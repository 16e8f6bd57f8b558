/*
 * Reads and writes item-list rows of a DebtAccount typed dataset, together with a few related
 * datasets, through commands from a fresh ItemCommandSet that each method builds on the shared
 * DbConnectionManager connection. Loads pick one prepared select command, bind parameters with
 * DbAdapterHelper and fill a new dataset. Writes run inside a ReadCommitted transaction and commit
 * it only when the method opened it. Failures are recorded with ProjectData.SetProjectError and
 * most are rethrown as DataAccessException with a message from StringTable. InsertRecords first
 * runs the private FillDerivedFields and ApplyDebtorSortCode steps, which use the asset-group
 * mappings MapStatusCode, MapStatusText and ComputeStatusFromFlags to fill blank status and sort
 * fields before rows are written.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Xml;
using log4net;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using AmaCore;
using App.Data;
using App.Data4;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataSync;
using Reporting;

namespace DataAccess
{
    /// <summary>
    /// Stateless holder of static data-access methods; every call builds its own ItemCommandSet, so
    /// nothing is shared between calls except the connection and the logger. ComVisible exposes the
    /// type to COM, and the empty public parameterless constructor lets COM clients create an
    /// instance.
    /// </summary>
    [ComVisible(true)]
    public class RecordRepository2
    {
        public const string AddObjectCaption = "Добавить объект";
        public const string NameKey = "name";
        /// <summary>
        /// One logger for the whole class; LoadSummary, LoadVariants and LoadHistory write a
        /// warning through it, formatted with the class name, on every call before they query.
        /// </summary>
        private static ILog log = LogFactory.GetLogger();

        public RecordRepository2()
        {
        }

        /// <summary>
        /// NewItemListRow only creates a row that follows the ItemList schema, and the fresh Guid
        /// makes its key unique before it reaches the database. The row is not in the table yet:
        /// the caller must add it to account.ItemList, or InsertRecords and SaveChanges will never
        /// see it as Added.
        /// </summary>
        public static DebtAccount.ItemListRow CreateRecord(DebtAccount account)
        {
            DebtAccount.ItemListRow row = account.ItemList.NewItemListRow();
            row.Id = Guid.NewGuid();
            return row;
        }

        /// <summary>
        /// Inserts only the rows of ItemList that are in the Added state, after filling in derived
        /// fields and the sort code. As in SetLinkedIds and SaveChanges, a transaction passed in
        /// by the caller is left for the caller to commit.
        /// </summary>
        public static void InsertRecords(DebtAccount account, IDbTransaction transaction = null)
        {
            ItemCommandSet commands = null;
            try
            {
                commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                // With a caller's transaction the insert joins the caller's unit of work; without
                // one the method opens its own ReadCommitted transaction on the set's connection
                // and commits it at the end.
                if (transaction != null)
                {
                    commands.Transaction = transaction;
                }
                else
                {
                    commands.Transaction = commands.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                // Only InsertCommand is enlisted, because only Added rows are passed to the
                // adapter here; leaving the command outside the transaction would make the
                // provider reject it while a transaction is open.
                commands.DataAdapter.InsertCommand.Transaction = commands.Transaction;
                // GetChanges returns a copy holding just the Added rows, or null when there are
                // none, in which case nothing is written and only the commit step runs. Derived
                // fields and the sort code are written into this copy, so they reach the database
                // but do not appear in the rows of account, which also keep their Added state.
                DebtAccount.ItemListDataTable added = account.ItemList.GetChanges(DataRowState.Added) as DebtAccount.ItemListDataTable;
                if (added != null)
                {
                    // Both helpers get the transaction so that the category and debtor reads they
                    // make run in the same transaction as the insert. Blank status fields are
                    // filled first, then the sort code; each helper leaves most of the values a
                    // caller has already set.
                    FillDerivedFields(added, commands.Transaction);
                    ApplyDebtorSortCode(added, commands.Transaction);
                    DbAdapterHelper.UpdateTable(commands.DataAdapter, added);
                }
                if (transaction == null)
                {
                    commands.Transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                // The rollback covers a transaction passed in by the caller as well, so after a
                // failure the caller's whole unit of work is undone and the original exception is
                // kept as the inner exception of the DataAccessException.
                ProjectData.SetProjectError(ex);
                commands.Transaction.Rollback();
                throw new DataAccessException(StringTable.akm(), ex);
            }
        }

        /// <summary>
        /// Sends only the Modified rows of the whole dataset through the adapter's update command.
        /// As with InsertRecords, a transaction supplied by the caller is not committed here.
        /// </summary>
        public static void UpdateRecords(DebtAccount account, IDbTransaction transaction = null)
        {
            ItemCommandSet commands = null;
            try
            {
                commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                if (transaction != null)
                {
                    commands.Transaction = transaction;
                }
                else
                {
                    commands.Transaction = commands.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                // Only UpdateCommand is enlisted, since the dataset handed to the adapter contains
                // nothing but Modified rows.
                commands.DataAdapter.UpdateCommand.Transaction = commands.Transaction;
                DataSet modified = account.GetChanges(DataRowState.Modified);
                if (modified != null)
                {
                    // The adapter gets a copy of the changes, so the rows in account are still
                    // Modified after a successful call unless the caller accepts the changes.
                    commands.DataAdapter.Update(modified);
                }
                if (transaction == null)
                {
                    commands.Transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                commands.Transaction.Rollback();
                throw new DataAccessException(StringTable.akN(), ex);
            }
        }

        /// <summary>
        /// Runs one prepared update outside the adapter's Update path: the adapter's UpdateCommand
        /// slot is just a holder for a specialized command that is executed directly with
        /// ExecuteNonQuery. The id and linkedId values are converted with RecordHelper.ToDbValue
        /// before binding, and a failure rolls back the transaction even when the caller supplied
        /// it.
        /// </summary>
        public static void SetLinkedIds(Guid id, Guid linkedId, IDbTransaction transaction = null)
        {
            ItemCommandSet commands = new ItemCommandSet(ref DbConnectionManager.Connection);
            try
            {
                if (transaction == null)
                {
                    commands.Transaction = commands.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    commands.Transaction = transaction;
                }
                // Replacing UpdateCommand only affects this ItemCommandSet instance, which is
                // discarded after the call, so later calls still get the set's default update
                // command.
                commands.DataAdapter.UpdateCommand = commands.GetCleanClaimIdByClaimIdCommand();
                commands.DataAdapter.UpdateCommand.Transaction = commands.Transaction;
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.UpdateCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.UpdateCommand, StringTable.aFO(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(linkedId)));
                commands.DataAdapter.UpdateCommand.ExecuteNonQuery();
                if (transaction == null)
                {
                    commands.Transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                commands.Transaction.Rollback();
                throw new DataAccessException(StringTable.akn(), ex);
            }
        }

        /// <summary>
        /// Same pattern as SetLinkedIds with a different prepared command. Note the binding order:
        /// linkedId goes to the first parameter and id to the second, the reverse of the order in
        /// the argument list.
        /// </summary>
        public static void SetReversedLinkIds(Guid id, Guid linkedId, IDbTransaction transaction = null)
        {
            ItemCommandSet commands = new ItemCommandSet(ref DbConnectionManager.Connection);
            try
            {
                if (transaction == null)
                {
                    commands.Transaction = commands.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    commands.Transaction = transaction;
                }
                commands.DataAdapter.UpdateCommand = commands.GetUpdateCreditorClaimIdCommand();
                commands.DataAdapter.UpdateCommand.Transaction = commands.Transaction;
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.UpdateCommand, StringTable.agd(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(linkedId)));
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.UpdateCommand, StringTable.agE(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                commands.DataAdapter.UpdateCommand.ExecuteNonQuery();
                if (transaction == null)
                {
                    commands.Transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                commands.Transaction.Rollback();
                throw new DataAccessException(StringTable.akO(), ex);
            }
        }

        /// <summary>
        /// Writes the boolean active into a single row selected by id through a dedicated update
        /// command; the transaction rules match SetLinkedIds, including rollback of a caller's
        /// transaction on failure.
        /// </summary>
        public static void SetActiveFlag(Guid id, bool active, IDbTransaction transaction = null)
        {
            ItemCommandSet commands = new ItemCommandSet(ref DbConnectionManager.Connection);
            try
            {
                if (transaction == null)
                {
                    commands.Transaction = commands.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    commands.Transaction = transaction;
                }
                commands.DataAdapter.UpdateCommand = commands.GetUpdateHasPinnedFileCommand();
                commands.DataAdapter.UpdateCommand.Transaction = commands.Transaction;
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.UpdateCommand, StringTable.VH(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(active)));
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.UpdateCommand, StringTable.aeK(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                commands.DataAdapter.UpdateCommand.ExecuteNonQuery();
                if (transaction == null)
                {
                    commands.Transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                commands.Transaction.Rollback();
                throw new DataAccessException(StringTable.Vh(), ex);
            }
        }

        /// <summary>
        /// Sets the same flag to false through a command that takes no id, so it affects every row
        /// that command targets. It always opens and commits its own transaction and cannot join a
        /// caller's.
        /// </summary>
        public static void DeactivateAll()
        {
            ItemCommandSet commands = new ItemCommandSet(ref DbConnectionManager.Connection);
            try
            {
                commands.Transaction = commands.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                commands.DataAdapter.UpdateCommand = commands.GetUpdateHasPinnedFileAllToFalseCommand();
                // The parameter is bound before the transaction is attached; the order does not
                // matter as long as both happen before ExecuteNonQuery.
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.UpdateCommand, StringTable.VH(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(false)));
                commands.DataAdapter.UpdateCommand.Transaction = commands.Transaction;
                commands.DataAdapter.UpdateCommand.ExecuteNonQuery();
                commands.Transaction.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                commands.Transaction.Rollback();
                throw new DataAccessException(StringTable.Vh(), ex);
            }
        }

        /// <summary>
        /// Works only on the in-memory dataset and writes nothing to the database. Select uses a
        /// filter built from a StringTable format and id; when no row matches, indexing [0] throws
        /// IndexOutOfRangeException. The kind drives both the status text and the status code, so
        /// all three stay consistent.
        /// </summary>
        public static void ApplyRowStatus(DebtAccount account, Guid id, Guid kindId, RecordHelper.PropertyCategory category)
        {
            DebtAccount.ItemListRow row = (DebtAccount.ItemListRow)account.ItemList.Select(string.Format(StringTable.ako(), id))[0];
            row.KindId = kindId;
            row.StatusText = MapStatusText(kindId);
            row.StatusCode = MapStatusCode(kindId);
            // The checked cast throws OverflowException if the category's underlying value falls
            // outside the short range, instead of silently wrapping.
            row.AccessLevel = checked((short)category);
        }

        /// <summary>
        /// Fills a new DebtAccount with the set's plain SelectCommand and no parameters; any
        /// failure, including connection errors, comes back as DataAccessException.
        /// </summary>
        public static DebtAccount LoadAll()
        {
            try
            {
                ItemCommandSet commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                DebtAccount result = new DebtAccount();
                commands.DataAdapter.SelectCommand = commands.SelectCommand;
                commands.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.akP(), ex);
            }
        }

        /// <summary>
        /// Binds id to the select's id parameter, then fills; an id that matches nothing yields an
        /// empty ItemList rather than an error.
        /// </summary>
        public static DebtAccount LoadByKey(Guid id)
        {
            try
            {
                ItemCommandSet commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                DebtAccount result = new DebtAccount();
                commands.DataAdapter.SelectCommand = commands.SecondaryCommand;
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                commands.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.akP(), ex);
            }
        }

        /// <summary>
        /// Same shape as LoadByKey with a different prepared select; only the id parameter is
        /// bound.
        /// </summary>
        public static DebtAccount LoadDetailed(Guid id)
        {
            try
            {
                ItemCommandSet commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                DebtAccount result = new DebtAccount();
                commands.DataAdapter.SelectCommand = commands.GetSelectAllItemForKMAndIG();
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                commands.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.akP(), ex);
            }
        }

        /// <summary>
        /// Same shape as LoadByKey with the set's GetSelectAllItemList command and the id
        /// parameter.
        /// </summary>
        public static DebtAccount LoadExtended(Guid id)
        {
            try
            {
                ItemCommandSet commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                DebtAccount result = new DebtAccount();
                commands.DataAdapter.SelectCommand = commands.GetSelectAllItemList();
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                commands.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.akP(), ex);
            }
        }

        /// <summary>
        /// Binds two values, the id and the kind, to the prepared select; both are converted with
        /// RecordHelper.ToDbValue before binding.
        /// </summary>
        public static DebtAccount LoadFiltered(Guid id, Guid kindId)
        {
            try
            {
                ItemCommandSet commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                DebtAccount result = new DebtAccount();
                commands.DataAdapter.SelectCommand = commands.GetSelectAllByManprocIdAndGroupId();
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.ajk(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(kindId)));
                commands.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.akP(), ex);
            }
        }

        /// <summary>
        /// Same shape as LoadByKey with the GetSelectAllForIGItemList command and only the id
        /// bound.
        /// </summary>
        public static DebtAccount LoadByKind(Guid id)
        {
            try
            {
                ItemCommandSet commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                DebtAccount result = new DebtAccount();
                commands.DataAdapter.SelectCommand = commands.GetSelectAllForIGItemList();
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                commands.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.akP(), ex);
            }
        }

        /// <summary>
        /// The kind parameter is fixed to the DebtorsDebt asset group, so callers pass only the id.
        /// The group Guid is bound directly, without the ToDbValue conversion that the id goes
        /// through.
        /// </summary>
        public static DebtAccount LoadActiveByKind(Guid id)
        {
            try
            {
                ItemCommandSet commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                DebtAccount result = new DebtAccount();
                commands.DataAdapter.SelectCommand = commands.GetMergedCommand();
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.ajk(), RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.DebtorsDebt));
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                commands.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.akP(), ex);
            }
        }

        /// <summary>
        /// Returns true when the count command yields a number greater than zero; the scalar is
        /// converted with the VB Conversions.ToInteger rules.
        /// </summary>
        public static bool RecordExists(Guid id)
        {
            try
            {
                ItemCommandSet commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                DbAdapterHelper.AddValueParameter(commands.GetSelectCountByBankCommand(), StringTable.wK(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                return Conversions.ToInteger(commands.GetSelectCountByBankCommand().ExecuteScalar()) > 0;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.akp(), ex);
            }
        }

        /// <summary>
        /// Logs a warning on every call before querying, then fills with the SelectCommand read
        /// through the AdapterBase cast, which binds to the member as AdapterBase declares it. It
        /// binds the id under a different parameter name than LoadAll's sibling loads and reports
        /// failures with its own message.
        /// </summary>
        public static DebtAccount LoadSummary(Guid id)
        {
            log.WarnFormat(StringTable.ue(), typeof(RecordRepository2).Name);
            try
            {
                ItemCommandSet commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                DebtAccount result = new DebtAccount();
                commands.DataAdapter.SelectCommand = ((AdapterBase)commands).SelectCommand;
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.aeK(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                commands.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.aek(), ex);
            }
        }

        /// <summary>
        /// Logs the same kind of warning as LoadSummary, then fills from the
        /// GetSelectClaimIdCommand select with id bound to the parameter that SetLinkedIds uses for
        /// linkedId.
        /// </summary>
        public static DebtAccount LoadVariants(Guid id)
        {
            log.WarnFormat(StringTable.akQ(), typeof(RecordRepository2).Name);
            try
            {
                ItemCommandSet commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                DebtAccount result = new DebtAccount();
                commands.DataAdapter.SelectCommand = commands.GetSelectClaimIdCommand();
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.aFO(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                commands.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.aek(), ex);
            }
        }

        /// <summary>
        /// Logs a warning with the class name, then fills using the
        /// GetSelectManprocIdAndIsPersonalCommand select bound by id.
        /// </summary>
        public static DebtAccount LoadHistory(Guid id)
        {
            log.WarnFormat(StringTable.akq(), typeof(RecordRepository2).Name);
            try
            {
                ItemCommandSet commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                DebtAccount result = new DebtAccount();
                commands.DataAdapter.SelectCommand = commands.GetSelectManprocIdAndIsPersonalCommand();
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                commands.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.aek(), ex);
            }
        }

        /// <summary>
        /// Fills a new DebtAccount after binding id and kindId as the two values of the chosen
        /// command.
        /// </summary>
        public static DebtAccount LoadMatching(Guid id, Guid kindId)
        {
            try
            {
                ItemCommandSet commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                DebtAccount result = new DebtAccount();
                commands.DataAdapter.SelectCommand = commands.InsertCommand;
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.ajk(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(kindId)));
                commands.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.akR(), ex);
            }
        }

        /// <summary>
        /// Binds three values, id, kindId and level, converting each with ToDbValue, and fills a
        /// new DebtAccount.
        /// </summary>
        public static DebtAccount LoadByKindAndLevel(Guid id, Guid kindId, int level)
        {
            try
            {
                ItemCommandSet commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                DebtAccount result = new DebtAccount();
                commands.DataAdapter.SelectCommand = commands.DeleteCommand;
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.ajk(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(kindId)));
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.akr(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(level)));
                commands.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.akS(), ex);
            }
        }

        /// <summary>
        /// Binds only kindId and fills a new DebtAccount; no id parameter is involved.
        /// </summary>
        public static DebtAccount LoadByCategory(Guid kindId)
        {
            try
            {
                ItemCommandSet commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                DebtAccount result = new DebtAccount();
                commands.DataAdapter.SelectCommand = commands.UpdateCommand;
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.ajk(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(kindId)));
                commands.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.akR(), ex);
            }
        }

        /// <summary>
        /// Binds three values: the id, the CashAssets group Guid as the fixed kind, and accountId,
        /// so only cash-asset rows of that account are requested.
        /// </summary>
        public static DebtAccount LoadByCategoryAndKind(Guid id, Guid accountId)
        {
            try
            {
                ItemCommandSet commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                DebtAccount result = new DebtAccount();
                commands.DataAdapter.SelectCommand = commands.GetSelectCashAssetsByAccountId();
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.ajk(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.CashAssets))));
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.Ul(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(accountId)));
                commands.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.aks(), ex);
            }
        }

        /// <summary>
        /// When a transaction is passed, the select runs inside it and can see rows that
        /// transaction has written but not yet committed. Without one, the command gets whatever
        /// Transaction the new set already holds.
        /// </summary>
        public static DebtAccount LoadWithTransaction(Guid id, IDbTransaction transaction = null)
        {
            try
            {
                ItemCommandSet commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                if (transaction != null)
                {
                    commands.Transaction = transaction;
                }
                DebtAccount result = new DebtAccount();
                commands.DataAdapter.SelectCommand = commands.GetSelectLastItemNumberCommand();
                commands.DataAdapter.SelectCommand.Transaction = commands.Transaction;
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                commands.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.akP(), ex);
            }
        }

        /// <summary>
        /// Returns 0 when no row comes back; otherwise it reads one column of the first row through
        /// RecordHelper.GetRowLong with 0 as the default. Passing the transaction lets a caller
        /// read a value its own uncommitted writes have changed.
        /// </summary>
        public static long GetFirstLong(Guid id, IDbTransaction transaction = null)
        {
            DebtAccount loaded = LoadWithTransaction(id, transaction);
            long result;
            if (loaded.ItemList.Count == 0)
            {
                result = 0L;
            }
            else
            {
                result = RecordHelper.GetRowLong(loaded.ItemList[0], StringTable.akT(), 0L);
            }
            return result;
        }

        /// <summary>
        /// Deletes by id through the set's DeleteCommand in its own transaction and returns the
        /// provider's affected-row count, so 0 means no row matched the id.
        /// </summary>
        public static int DeleteRecord(Guid id)
        {
            ItemCommandSet commands = null;
            try
            {
                commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                commands.Transaction = commands.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                ((AdapterBase)commands).DeleteCommand.Transaction = commands.Transaction;
                DbAdapterHelper.AddValueParameter(((AdapterBase)commands).DeleteCommand, StringTable.aeK(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                int affected = ((AdapterBase)commands).DeleteCommand.ExecuteNonQuery();
                commands.Transaction.Commit();
                return affected;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                commands.Transaction.Rollback();
                throw new DataAccessException(StringTable.akt(), ex);
            }
        }

        /// <summary>
        /// Same transaction pattern as DeleteRecord, but runs the set's WriteCommand bound by the
        /// id parameter that the loads use, so one call can remove several rows; the count of
        /// removed rows is returned.
        /// </summary>
        public static int DeleteByOwner(Guid id)
        {
            ItemCommandSet commands = null;
            try
            {
                commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                commands.Transaction = commands.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                ((AdapterBase)commands).WriteCommand.Transaction = commands.Transaction;
                DbAdapterHelper.AddValueParameter(((AdapterBase)commands).WriteCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                int affected = ((AdapterBase)commands).WriteCommand.ExecuteNonQuery();
                commands.Transaction.Commit();
                return affected;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                commands.Transaction.Rollback();
                throw new DataAccessException(StringTable.akU(), ex);
            }
        }

        /// <summary>
        /// Deletes the rows matching both id and kindId through the group-delete command and
        /// returns the affected-row count; it always uses its own transaction.
        /// </summary>
        public static int DeleteByPair(Guid id, Guid kindId)
        {
            ItemCommandSet commands = null;
            try
            {
                commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                commands.Transaction = commands.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                commands.GetDeleteGroupCommand().Transaction = commands.Transaction;
                DbAdapterHelper.AddValueParameter(commands.GetDeleteGroupCommand(), StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                DbAdapterHelper.AddValueParameter(commands.GetDeleteGroupCommand(), StringTable.ajk(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(kindId)));
                int affected = commands.GetDeleteGroupCommand().ExecuteNonQuery();
                commands.Transaction.Commit();
                return affected;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                commands.Transaction.Rollback();
                throw new DataAccessException(StringTable.aku(), ex);
            }
        }

        /// <summary>
        /// Reports whether the similarity check finds at least one match for the id, number and
        /// text combination. Instead of adding parameters, it assigns values to three parameters
        /// that already exist on the command, looked up by name.
        /// </summary>
        public static bool ExistsWithValue(Guid id, int number, string text)
        {
            try
            {
                ItemCommandSet commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                IDataParameterCollection parameters = commands.GetSelectCheckForSimilarCommand().Parameters;
                // The assignment goes through late binding because the collection indexer returns
                // object; the member being set is named by a StringTable entry, and each value
                // first goes through RecordHelper.ToDbValue.
                NewLateBinding.LateSetComplex(parameters[StringTable.LocalText649()], null, StringTable.ua(), new object[] { RecordHelper.ToDbValue(id) }, null, null, false, true);
                NewLateBinding.LateSetComplex(parameters[StringTable.akV()], null, StringTable.ua(), new object[] { RecordHelper.ToDbValue(number) }, null, null, false, true);
                NewLateBinding.LateSetComplex(parameters[StringTable.aAx()], null, StringTable.ua(), new object[] { RecordHelper.ToDbValue(text) }, null, null, false, true);
                return Conversions.ToInteger(commands.GetSelectCheckForSimilarCommand().ExecuteScalar()) > 0;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.akP(), ex);
            }
        }

        /// <summary>
        /// Loads by id and kindId and can narrow the result with an extra SQL fragment. When
        /// condition is not empty, the caller's parameter objects are added to the select, the
        /// fragment is rewritten by two text replacements and given a suffix, then spliced into the
        /// command text. An empty condition ignores parameters entirely.
        /// </summary>
        public static DebtAccount SearchWithParams(Guid id, Guid kindId, string condition, ArrayList parameters)
        {
            ItemCommandSet commands;
            DebtAccount result;
            try
            {
                commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                result = new DebtAccount();
                commands.DataAdapter.SelectCommand = commands.InsertCommand;
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.ajk(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(kindId)));
                // Operators.CompareString treats null as an empty string, so a null condition
                // behaves like an empty one and parameters is never enumerated.
                if (Operators.CompareString(condition, string.Empty, false) != 0)
                {
                    // parameters must hold IDbDataParameter objects; any other element type makes
                    // the foreach cast throw, and the failure comes back as DataAccessException.
                    foreach (IDbDataParameter parameter in parameters)
                    {
                        commands.DataAdapter.SelectCommand.Parameters.Add(parameter);
                    }
                    condition = condition.Replace(StringTable.uN(), StringTable.un());
                    condition = condition.Replace(StringTable.akE(), StringTable.ake());
                    condition += StringTable.d();
                    // The fragment is inserted just before the first occurrence of a marker text
                    // inside the prepared SQL, so the marker must be present in that command's
                    // text.
                    commands.DataAdapter.SelectCommand.CommandText = commands.DataAdapter.SelectCommand.CommandText.Insert(commands.DataAdapter.SelectCommand.CommandText.IndexOf(StringTable.akv()), condition);
                }
                commands.DataAdapter.Fill(result);
                // Clearing the collection after Fill detaches the caller's parameter objects from
                // this command, so they can be added to another command afterwards.
                commands.DataAdapter.SelectCommand.Parameters.Clear();
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.akR(), ex);
            }
        }

        /// <summary>
        /// Same filtering scheme as SearchWithParams, built on SecondaryCommand with only id bound
        /// and a different splice marker. An optional connection lets the query run somewhere other
        /// than the shared connection.
        /// </summary>
        public static DebtAccount SearchByText(Guid id, string condition, ArrayList parameters, IDbConnection connection = null)
        {
            ItemCommandSet commands;
            DebtAccount result;
            try
            {
                // A null connection falls back to the shared connection; the local variable is
                // passed by ref, so the shared field itself is not handed to the constructor.
                if (connection == null)
                {
                    connection = DbConnectionManager.Connection;
                }
                commands = new ItemCommandSet(ref connection);
                result = new DebtAccount();
                commands.DataAdapter.SelectCommand = commands.SecondaryCommand;
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                if (Operators.CompareString(condition, string.Empty, false) != 0)
                {
                    foreach (IDbDataParameter parameter in parameters)
                    {
                        commands.DataAdapter.SelectCommand.Parameters.Add(parameter);
                    }
                    condition = condition.Replace(StringTable.uN(), StringTable.un());
                    condition = condition.Replace(StringTable.akE(), StringTable.ake());
                    condition += StringTable.d();
                    commands.DataAdapter.SelectCommand.CommandText = commands.DataAdapter.SelectCommand.CommandText.Insert(commands.DataAdapter.SelectCommand.CommandText.IndexOf(StringTable.akW()), condition);
                }
                commands.DataAdapter.Fill(result);
                commands.DataAdapter.SelectCommand.Parameters.Clear();
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.akP(), ex);
            }
        }

        /// <summary>
        /// Starts from the same merged select as LoadActiveByKind, with the kind fixed to
        /// DebtorsDebt. A non-empty condition is not spliced inside the SQL; the whole command text
        /// is wrapped, with prefix text before it and the rewritten condition after it. Unlike the
        /// other search methods, this one leaves the added parameters on the command after Fill.
        /// </summary>
        public static DebtAccount SearchByTextAndKind(Guid id, string condition, ArrayList parameters)
        {
            ItemCommandSet commands;
            DebtAccount result;
            try
            {
                commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                result = new DebtAccount();
                commands.DataAdapter.SelectCommand = commands.GetMergedCommand();
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.ajk(), RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.DebtorsDebt));
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                if (Operators.CompareString(condition, string.Empty, false) != 0)
                {
                    foreach (IDbDataParameter parameter in parameters)
                    {
                        commands.DataAdapter.SelectCommand.Parameters.Add(parameter);
                        // On Npgsql connections each parameter typed as Double has its value
                        // coerced to a .NET double after it is added, for example a decimal 12.5m
                        // becomes 12.5. The check reads the shared connection's kind.
                        if (DbConnectionManager.GetConnectionKind(DbConnectionManager.Connection) == DbConnectionManager.ConnectionKind.Npgsql && parameter.DbType == DbType.Double)
                        {
                            parameter.Value = Conversions.ToDouble(parameter.Value);
                        }
                    }
                    // Only one text replacement is applied here, then a prefix is added to the
                    // condition and a suffix is appended, before the text is wrapped around the
                    // command.
                    condition = condition.Replace(StringTable.akE(), StringTable.ao());
                    condition = StringTable.akw() + condition;
                    condition += StringTable.d();
                    commands.DataAdapter.SelectCommand.CommandText = StringTable.akX() + commands.DataAdapter.SelectCommand.CommandText + condition;
                }
                commands.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.akP(), ex);
            }
        }

        /// <summary>
        /// Builds one XML element for a row, with child elements in a fixed order: name, number,
        /// description, note, unit value, quantity, appraised value, and two more when Flag4 is
        /// set. The ref arguments receive quantity and appraised value only when those fields are
        /// not null; otherwise the caller's values stay unchanged, so callers can use them as
        /// running inputs.
        /// </summary>
        public static XmlNode BuildXmlElement(DebtAccount.ItemListRow row, XmlDocument document, ref double value, ref double secondValue, ref double quantity, ref double secondQuantity)
        {
            XmlNode element = document.CreateElement(StringTable.KU());
            XmlNode child = document.CreateElement(StringTable.Ks());
            child.InnerText = row.Name;
            element.AppendChild(child);
            child = document.CreateElement(StringTable.akx());
            if (row.IsNumberNull())
            {
                child.InnerText = StringTable.ao();
            }
            else
            {
                child.InnerText = Conversions.ToString((int)row.Number);
            }
            element.AppendChild(child);
            child = document.CreateElement(StringTable.akY());
            child.InnerText = row.Description;
            element.AppendChild(child);
            child = document.CreateElement(StringTable.aky());
            child.InnerText = row.Note;
            element.AppendChild(child);
            child = document.CreateElement(StringTable.akZ());
            // The non-short-circuit | checks both null tests; the unit value is written only when
            // both fields exist. Example: TotalValue 1000 and Quantity 4 give 250 before
            // DoubleToText formats it.
            if (row.IsTotalValueNull() | row.IsQuantityNull())
            {
                child.InnerText = StringTable.ao();
            }
            else
            {
                child.InnerText = CommonHelpers.DoubleToText(row.TotalValue / row.Quantity);
            }
            element.AppendChild(child);
            child = document.CreateElement(StringTable.akz());
            if (row.IsQuantityNull())
            {
                child.InnerText = StringTable.ao();
            }
            else
            {
                child.InnerText = row.Quantity.ToString();
                // The quantity is written to the first ref output only when present; the appraised
                // value below sets the value output the same way.
                quantity = row.Quantity;
            }
            element.AppendChild(child);
            child = document.CreateElement(StringTable.aLA());
            if (row.IsAppraisedValueNull())
            {
                child.InnerText = StringTable.ao();
            }
            else
            {
                child.InnerText = CommonHelpers.DoubleToText(row.AppraisedValue);
                value = row.AppraisedValue;
            }
            element.AppendChild(child);
            // Flag4 is read only after its null check. When it is set, the same quantity and
            // appraised value are repeated under two further element names and copied into
            // secondQuantity and secondValue, so those outputs change only for flagged rows.
            if (!row.IsFlag4Null() && row.Flag4)
            {
                child = document.CreateElement(StringTable.aLa());
                if (row.IsQuantityNull())
                {
                    child.InnerText = StringTable.ao();
                }
                else
                {
                    child.InnerText = row.Quantity.ToString();
                    secondQuantity = row.Quantity;
                }
                element.AppendChild(child);
                child = document.CreateElement(StringTable.aLB());
                if (row.IsAppraisedValueNull())
                {
                    child.InnerText = StringTable.ao();
                }
                else
                {
                    child.InnerText = CommonHelpers.DoubleToText(row.AppraisedValue);
                    secondValue = row.AppraisedValue;
                }
                element.AppendChild(child);
            }
            return element;
        }

        /// <summary>
        /// Finds the price that was in force just before the procedure's date. It loads the
        /// procedure by id and takes its first row, loads records keyed by the procedure's
        /// IdentifierValue4 filtered by a StringTable condition, then reads the first matching
        /// record's price history. Missing records or an empty history give 0.
        /// </summary>
        public static double ComputeLatestValue(Guid id)
        {
            ManagerProcedureDataSet.ManagerProcedureRow procedure = (ManagerProcedureDataSet.ManagerProcedureRow)ProcedureService.LoadByIdentifier(id).ManagerProcedure.Rows[0];
            // The procedure lookup takes Rows[0] without a count check, so an id that matches no
            // procedure throws there and the exception propagates unwrapped.
            RecordSet3.RecordRow[] records = (RecordSet3.RecordRow[])RecordRepository3.LoadByKey(procedure.IdentifierValue4).Records.Select(StringTable.aLb());
            double result;
            if (records.Length > 0)
            {
                RecordSet3.RecordRow record = records[0];
                PriceHistory history = TableRepository.LoadRecords(record.Id);
                if (history.Entries.Rows.Count == 0)
                {
                    result = 0d;
                }
                else
                {
                    // The search considers only rows dated before the procedure date. When there
                    // is none, the check after the loop returns 0.
                    PriceHistory.PriceEntry latest = null;
                    foreach (PriceHistory.PriceEntry entry in history.Entries)
                    {
                        if (DateTime.Compare(entry.Date, procedure.DateValue1) < 0 && (latest == null || DateTime.Compare(entry.Date, latest.Date) > 0))
                        {
                            latest = entry;
                        }
                    }
                    // Example: with a procedure date of March 1 and entries dated Feb 10 and Feb
                    // 20, Feb 20 wins. If no entry precedes March 1, the result is 0.
                    if (latest == null || DateTime.Compare(latest.Date, procedure.DateValue1) >= 0)
                    {
                        result = 0d;
                    }
                    else if (record.UnitName.IndexOf(StringTable.aLC()) != -1)
                    {
                        // When the record's unit name contains a marker text, the price is scaled
                        // by 1000; example: a latest value of 2.5 gives 2500, otherwise 2.5 is
                        // returned as is.
                        result = latest.Value * 1000d;
                    }
                    else
                    {
                        result = latest.Value;
                    }
                }
            }
            else
            {
                result = 0d;
            }
            return result;
        }

        /// <summary>
        /// Rows whose kind is not a known asset group count as active; among known groups only
        /// CashAssets and ValueAddedTax give false. Example: a Transport row is active, a
        /// CashAssets row is not.
        /// </summary>
        public static bool IsActiveRecord(DebtAccount.ItemListRow row)
        {
            bool result;
            if (!RecordHelper.IsKnownAssetGroup(row.KindId))
            {
                result = true;
            }
            else
            {
                result = row.KindId != RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.CashAssets) & row.KindId != RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.ValueAddedTax);
            }
            return result;
        }

        /// <summary>
        /// Fills an untyped DataSet, so table and column names come from the query. The kind is
        /// fixed to CashAssets and only the id varies.
        /// </summary>
        public static DataSet LoadByOwnerAndKind(Guid id)
        {
            try
            {
                ItemCommandSet commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                DataSet result = new DataSet();
                commands.DataAdapter.SelectCommand = commands.GetSelectValutaByManprocId();
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                DbAdapterHelper.AddValueParameter(commands.DataAdapter.SelectCommand, StringTable.ajk(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.CashAssets))));
                commands.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.akB(), ex);
            }
        }

        /// <summary>
        /// Does nothing for a null or empty sequence, so no transaction is opened. Otherwise it
        /// wraps SetFlagBatch in its own transaction and commits only after every batch has
        /// succeeded.
        /// </summary>
        public static void SetFlagForMany(IEnumerable<Guid> ids, bool flag)
        {
            if (ids != null && ids.Any())
            {
                IDbTransaction transaction = null;
                try
                {
                    transaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                    SetFlagBatch(ids, flag, transaction);
                    transaction.Commit();
                }
                catch (Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    if (transaction != null)
                    {
                        transaction.Rollback();
                    }
                    // The rethrow keeps whatever SetFlagBatch raised, usually its
                    // DataAccessException, with the original stack instead of wrapping it again.
                    throw;
                }
            }
        }

        /// <summary>
        /// Writes flag for the given ids in groups, one command per group, all inside the caller's
        /// transaction, which must be non-null because its Connection builds the command set. It
        /// never commits or rolls back; that is left to the caller.
        /// </summary>
        public static void SetFlagBatch(IEnumerable<Guid> ids, bool flag, IDbTransaction transaction)
        {
            if (ids != null && ids.Any())
            {
                try
                {
                    IDbConnection connection = transaction.Connection;
                    ItemCommandSet commands = new ItemCommandSet(ref connection);
                    List<Guid> batch = new List<Guid>();
                    foreach (Guid id in ids)
                    {
                        batch.Add(id);
                        // The batch is flushed at 20 ids so each command carries a bounded IN
                        // list. Example: 45 ids give commands of 20, 20 and 5 ids.
                        if (batch.Count == 20)
                        {
                            IDbCommand command = commands.CreateInListCommand(flag, batch);
                            command.Transaction = transaction;
                            command.ExecuteNonQuery();
                            batch.Clear();
                        }
                    }
                    // Sends the leftover ids that did not fill a last group of 20; with an exact
                    // multiple of 20 the list is already empty and nothing extra runs.
                    if (batch.Count > 0)
                    {
                        IDbCommand command = commands.CreateInListCommand(flag, batch);
                        command.Transaction = transaction;
                        command.ExecuteNonQuery();
                    }
                }
                catch (Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    throw new DataAccessException(StringTable.aLc(), ex);
                }
            }
        }

        /// <summary>
        /// Clears the adapter's mappings and maps the default source table name to one table of the
        /// bidding dataset, so Fill writes the rows there rather than into a new table. The select
        /// is built for the given id.
        /// </summary>
        public static ItemsForBiddingDS LoadMappedSet(Guid id)
        {
            try
            {
                ItemCommandSet commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                // Without the Clear, mappings left on the set's adapter could send the rows to
                // another table.
                commands.DataAdapter.TableMappings.Clear();
                commands.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aJM());
                commands.DataAdapter.SelectCommand = commands.CreateSelectByIdCommand(id);
                ItemsForBiddingDataSet result = new ItemsForBiddingDataSet();
                commands.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.aLD(), ex);
            }
        }

        /// <summary>
        /// Binds the id as a typed Guid parameter, maps the source table to the option table, fills
        /// the whole bidding dataset and returns only its OptionTable, which holds every row the
        /// select returned.
        /// </summary>
        public static ItemsForBiddingDS.OptionDataTable LoadFirstMappedRow(Guid id)
        {
            try
            {
                ItemCommandSet commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                IDbCommand command = commands.CreateSelectAllCommand();
                DbAdapterHelper.AddParameter(command, StringTable.LocalText649(), id, DbType.Guid);
                commands.DataAdapter.SelectCommand = command;
                ItemsForBiddingDataSet result = new ItemsForBiddingDataSet();
                // The mapping is set after the select command is assigned but before Fill, which
                // is the only time the adapter reads mappings.
                commands.DataAdapter.TableMappings.Clear();
                commands.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aLd());
                commands.DataAdapter.Fill(result);
                return result.OptionTable;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.aLE(), ex);
            }
        }

        /// <summary>
        /// Checks the whole owning DataSet, not only this table, for Modified rows and returns
        /// before opening a transaction when there are none. Otherwise it commits or rolls back its
        /// own transaction around SaveRowWithTransaction and rethrows the original exception.
        /// </summary>
        public static void SaveRow(ItemsForBiddingDS.OptionDataTable table)
        {
            IDbTransaction transaction = null;
            try
            {
                if (table.DataSet.GetChanges(DataRowState.Modified) == null)
                {
                    return;
                }
                transaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                SaveRowWithTransaction(table, transaction);
                transaction.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                if (transaction != null)
                {
                    transaction.Rollback();
                }
                throw;
            }
        }

        /// <summary>
        /// Sends the Modified rows of the table's DataSet through the command from
        /// CreateSelectByFlagsCommand, installed as the adapter's UpdateCommand inside the caller's
        /// transaction. The mapping must match the one used when loading so the adapter finds the
        /// option table in the copy. Commit and rollback are left to the caller.
        /// </summary>
        public static void SaveRowWithTransaction(ItemsForBiddingDS.OptionDataTable table, IDbTransaction transaction)
        {
            try
            {
                ItemsForBiddingDataSet changes = (ItemsForBiddingDataSet)table.DataSet.GetChanges(DataRowState.Modified);
                if (changes == null)
                {
                    return;
                }
                IDbConnection connection = transaction.Connection;
                ItemCommandSet commands = new ItemCommandSet(ref connection);
                IDbCommand command = commands.CreateSelectByFlagsCommand();
                command.Transaction = transaction;
                commands.DataAdapter.UpdateCommand = command;
                commands.DataAdapter.TableMappings.Clear();
                commands.DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aLd());
                // Update works on the copy returned by GetChanges, so the caller's rows stay
                // Modified until the caller accepts the changes.
                commands.DataAdapter.Update(changes);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.aLe(), ex);
            }
        }

        /// <summary>
        /// Reads pairs directly with a data reader: column 0 is the Guid key and column 1 the flag.
        /// A duplicate key makes Dictionary.Add throw, and a DBNull flag makes GetBoolean throw;
        /// either surfaces as DataAccessException.
        /// </summary>
        public static Dictionary<Guid, bool> LoadFlagMap(Guid id)
        {
            Dictionary<Guid, bool> result = new Dictionary<Guid, bool>();
            try
            {
                ItemCommandSet commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                IDbCommand command = commands.CreateSelectRelatedCommand(id);
                // The using blocks close the reader and dispose the command even when a read
                // fails, leaving the shared connection free for its next command.
                using (command)
                {
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            Guid key = reader.GetGuid(0);
                            bool flag = reader.GetBoolean(1);
                            result.Add(key, flag);
                        }
                    }
                }
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.aJL(), ex);
            }
        }

        /// <summary>
        /// Builds a display name per key from five reader columns: key, kind, name, first name and
        /// middle name. DBNull text columns become empty strings before formatting. Keys must be
        /// unique, since Dictionary.Add throws on a duplicate.
        /// </summary>
        public static Dictionary<Guid, string> LoadNameMap(Guid id)
        {
            Dictionary<Guid, string> result = new Dictionary<Guid, string>();
            try
            {
                ItemCommandSet commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                Guid personKind = RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2);
                IDbCommand command = commands.CreateSelectDetailCommand(id);
                using (command)
                {
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            Guid key = reader.GetGuid(0);
                            Guid kind = reader.GetGuid(1);
                            string name = string.Empty;
                            if (!reader.IsDBNull(2))
                            {
                                name = reader.GetString(2);
                            }
                            string firstName = string.Empty;
                            if (!reader.IsDBNull(3))
                            {
                                firstName = reader.GetString(3);
                            }
                            string middleName = string.Empty;
                            if (!reader.IsDBNull(4))
                            {
                                middleName = reader.GetString(4);
                            }
                            string displayName = string.Empty;
                            // Rows of the Person2 creditor group are formatted from first name,
                            // middle name and name; every other kind passes only the name through
                            // ExpandAbbreviations.
                            if (kind == personKind)
                            {
                                displayName = TextUtils.FormatNameInitials(firstName, middleName, name);
                            }
                            else
                            {
                                displayName = TextUtils.ExpandAbbreviations(name);
                            }
                            result.Add(key, displayName);
                        }
                    }
                }
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.aLF(), ex);
            }
        }

        /// <summary>
        /// A derived category is resolved to its BaseKindId, so it gets the same code as the group
        /// it derives from; a non-derived category uses its own Id.
        /// </summary>
        public static short GetStatusCode(ItemGroup.AssetCategoryRow category)
        {
            Guid kindId = Guid.Empty;
            if (category.IsDerived)
            {
                kindId = category.BaseKindId;
            }
            else
            {
                kindId = category.Id;
            }
            return MapStatusCode(kindId);
        }

        /// <summary>
        /// Maps an asset-group Guid to a short code. Buildings, Constructions, LandPlot,
        /// InsulatedSpace and IncompleteConstruction give 1, Transport 2, Equipment 3, DebtorsDebt
        /// 5, and every other Guid, including FixedAssets, IntangibleAssets or an unknown kind,
        /// gives 6.
        /// </summary>
        public static short MapStatusCode(Guid kindId)
        {
            short result;
            if (kindId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Buildings))
            {
                result = 1;
            }
            else if (kindId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Constructions))
            {
                result = 1;
            }
            else if (kindId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Transport))
            {
                result = 2;
            }
            else if (kindId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Equipment))
            {
                result = 3;
            }
            else if (kindId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.LandPlot))
            {
                result = 1;
            }
            else if (kindId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.InsulatedSpace))
            {
                result = 1;
            }
            else if (kindId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.IncompleteConstruction))
            {
                result = 1;
            }
            else if (kindId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.DebtorsDebt))
            {
                result = 5;
            }
            else
            {
                result = 6;
            }
            return result;
        }

        /// <summary>
        /// Resolves derived categories to their base kind the same way GetStatusCode does, so the
        /// text and the code always describe the same group.
        /// </summary>
        public static string GetStatusText(ItemGroup.AssetCategoryRow category)
        {
            Guid kindId = Guid.Empty;
            if (category.IsDerived)
            {
                kindId = category.BaseKindId;
            }
            else
            {
                kindId = category.Id;
            }
            return MapStatusText(kindId);
        }

        /// <summary>
        /// Chooses a pair of StringTable texts by asset group and combines them through a
        /// StringTable format. Buildings, Constructions and InsulatedSpace share one pair; any Guid
        /// not listed gets a fallback pair, so the result is never empty unless the table entries
        /// are.
        /// </summary>
        public static string MapStatusText(Guid kindId)
        {
            string first = string.Empty;
            string second = string.Empty;
            if (kindId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.FixedAssets))
            {
                first = StringTable.aLf();
                second = StringTable.aLG();
            }
            else if (kindId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Buildings))
            {
                first = StringTable.aLg();
                second = StringTable.aLH();
            }
            else if (kindId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Constructions))
            {
                first = StringTable.aLg();
                second = StringTable.aLH();
            }
            else if (kindId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Transport))
            {
                first = StringTable.aLh();
                second = StringTable.aLI();
            }
            else if (kindId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Equipment))
            {
                first = StringTable.aLi();
                second = StringTable.aLJ();
            }
            else if (kindId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.LandPlot))
            {
                first = StringTable.aLj();
                second = StringTable.aLK();
            }
            else if (kindId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.InsulatedSpace))
            {
                first = StringTable.aLg();
                second = StringTable.aLH();
            }
            else if (kindId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.IntangibleAssets))
            {
                first = StringTable.aLk();
                second = StringTable.aLL();
            }
            else if (kindId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.IncompleteConstruction))
            {
                first = StringTable.aLl();
                second = StringTable.aLM();
            }
            else if (kindId == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.DebtorsDebt))
            {
                first = StringTable.aLm();
                second = StringTable.aLN();
            }
            else
            {
                first = StringTable.aLn();
                second = StringTable.XL();
            }
            return string.Format(StringTable.aLO(), first, second);
        }

        /// <summary>
        /// Reads the five flags straight from the row; they are expected to be non-null here, since
        /// no null checks are made.
        /// </summary>
        public static short ComputeStatusCode(DebtAccount.ItemListRow row)
        {
            bool flag1 = row.Flag1;
            bool flag2 = row.Flag2;
            bool flag3 = row.Flag3;
            bool flag4 = row.Flag4;
            bool flag5 = row.Flag5;
            return ComputeStatusFromFlags(flag1, flag2, flag3, flag4, flag5);
        }

        /// <summary>
        /// Maps five flags to a code by exact pattern. Examples: all false gives 1; only flag5
        /// gives 3; flag2 alone or with flag3 gives 7; flag3 and flag4 without the others give 4;
        /// flag1 with flag3 gives 3.
        /// </summary>
        public static short ComputeStatusFromFlags(bool flag1, bool flag2, bool flag3, bool flag4, bool flag5)
        {
            short result;
            if (!flag1 && !flag2 && !flag3 && !flag4 && !flag5)
            {
                result = 1;
            }
            else if (!flag1 && !flag2 && !flag3 && !flag4 && flag5)
            {
                result = 3;
            }
            else if (flag1 && !flag2 && !flag3 && !flag4 && !flag5)
            {
                result = 3;
            }
            else if (!flag1 && flag2 && !flag3 && !flag4 && !flag5)
            {
                result = 7;
            }
            else if (!flag1 && !flag2 && flag3 && !flag4 && !flag5)
            {
                result = 4;
            }
            else if (!flag1 && !flag2 && !flag3 && flag4 && !flag5)
            {
                result = 4;
            }
            else if (!flag1 && !flag2 && flag3 && flag4 && !flag5)
            {
                result = 4;
            }
            else if (!flag1 && !flag2 && (flag3 || flag4) && flag5)
            {
                result = 3;
            }
            else if (flag1 && !flag2 && (flag3 || flag4) && !flag5)
            {
                result = 3;
            }
            else if (!flag1 && flag2 && (flag3 || flag4) && !flag5)
            {
                result = 7;
            }
            else if (flag1 && !flag2 && !flag3 && !flag4 && flag5)
            {
                result = 3;
            }
            else
            {
                // Any pattern not listed gives 0, for example flag1 and flag2 together, or flag1,
                // flag3 and flag5. FillDerivedFields then stores 0, and on a later run it treats
                // that value as blank again.
                result = 0;
            }
            return result;
        }

        /// <summary>
        /// Fills blank StateCode, StatusText and StatusCode on the given rows and keeps values that
        /// are already set. Kinds outside the AssetGroup enum are translated to their base kind
        /// through the procedure's custom categories before the status mappers run.
        /// </summary>
        private static void FillDerivedFields(DebtAccount.ItemListDataTable table, IDbTransaction transaction)
        {
            // Every AssetGroup enum member's Guid goes in, so membership means the kind can go
            // straight to MapStatusCode and MapStatusText.
            HashSet<Guid> knownKinds = new HashSet<Guid>();
            foreach (RecordHelper.AssetGroup group in Enum.GetValues(typeof(RecordHelper.AssetGroup)))
            {
                knownKinds.Add(RecordHelper.GetEnumGuid(group));
            }
            Dictionary<Guid, Guid> baseKinds = null;
            foreach (DebtAccount.ItemListRow row in table)
            {
                // A null or zero StateCode counts as blank and is recomputed from the row's five
                // flags.
                if (row.IsStateCodeNull() || row.StateCode == 0)
                {
                    row.StateCode = ComputeStatusCode(row);
                }
                Guid kindId = row.KindId;
                if (!knownKinds.Contains(row.KindId))
                {
                    // The category map is loaded at most once per call, inside the caller's
                    // transaction, from the ProcedureId of the first row with an unknown kind;
                    // later rows reuse it. Only derived categories with a BaseKindId are entered.
                    if (baseKinds == null)
                    {
                        baseKinds = new Dictionary<Guid, Guid>();
                        ItemGroup categories = BalanceRepository.LoadByIdInTransaction(row.ProcedureId, transaction);
                        foreach (ItemGroup.AssetCategoryRow category in categories.AssetCategory)
                        {
                            if (category.IsDerived && !category.IsBaseKindIdNull())
                            {
                                baseKinds.Add(category.Id, category.BaseKindId);
                            }
                        }
                    }
                    // An unknown kind that has no base-kind entry is passed on unchanged, so it
                    // falls back to code 6 and the fallback text pair.
                    if (baseKinds.ContainsKey(kindId))
                    {
                        kindId = baseKinds[kindId];
                    }
                }
                // Status text and code are only set when null, empty or zero, so a value the
                // caller supplied survives the insert.
                if (row.IsStatusTextNull() || string.IsNullOrEmpty(row.StatusText))
                {
                    row.StatusText = MapStatusText(kindId);
                }
                if (row.IsStatusCodeNull() || row.StatusCode == 0)
                {
                    row.StatusCode = MapStatusCode(kindId);
                }
            }
        }

        /// <summary>
        /// Runs only when at least one row has a null or zero SortCode. The sort code comes from
        /// the first debtor of the first row's procedure: its category name is looked up through
        /// EntryLookup and parsed as a short. An empty table, no debtor, a blank category or a
        /// failed parse leave all rows untouched.
        /// </summary>
        private static void ApplyDebtorSortCode(DebtAccount.ItemListDataTable table, IDbTransaction transaction)
        {
            if (table.Count != 0)
            {
                if (table.Any(row => row.IsSortCodeNull() || row.SortCode == 0))
                {
                    DebtorTable debtors = DebtorRepository.LoadDebtorRecord(table[0].ProcedureId, transaction);
                    if (debtors.Debtors.Count != 0)
                    {
                        DebtorTable.DebtorRow debtor = debtors.Debtors[0];
                        if (!debtor.IsCategoryNull() && !string.IsNullOrEmpty(debtor.Category))
                        {
                            string code = EntryLookup.GetName(debtor.Category, false);
                            short sortCode = 0;
                            if (short.TryParse(code, out sortCode))
                            {
                                // When it applies, the parsed code is written to every row of the
                                // table, including rows that already had a non-zero SortCode.
                                // Example: a category name "12" sets SortCode 12 on all rows.
                                foreach (DebtAccount.ItemListRow row in table)
                                {
                                    row.SortCode = sortCode;
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Binds the id on the command from GetSelectAllCustomGroupIG, installs that command as the
        /// select and fills a new DebtAccount.
        /// </summary>
        public static DebtAccount LoadAllByOwner(Guid id)
        {
            try
            {
                ItemCommandSet commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                DbAdapterHelper.AddValueParameter(commands.GetSelectAllCustomGroupIG(), StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                commands.DataAdapter.SelectCommand = commands.GetSelectAllCustomGroupIG();
                DebtAccount result = new DebtAccount();
                commands.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.aLo(), ex);
            }
        }

        /// <summary>
        /// Returns the scalar count for the id. A DBNull result maps to 0, and a null result, when
        /// no row comes back, also gives 0 because Conversions.ToInteger turns null into 0.
        /// </summary>
        public static int CountByOwner(Guid id)
        {
            try
            {
                ItemCommandSet commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                object value = RuntimeHelpers.GetObjectValue(commands.CreateSelectByTypeCommand(id).ExecuteScalar());
                if (Information.IsDBNull(RuntimeHelpers.GetObjectValue(value)))
                {
                    return 0;
                }
                return Conversions.ToInteger(value);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.aLP(), ex);
            }
        }

        /// <summary>
        /// Binds the id as an explicitly typed Guid parameter rather than through ToDbValue, then
        /// fills a new DebtAccount.
        /// </summary>
        public static DebtAccount LoadSummaryRows(Guid id)
        {
            try
            {
                ItemCommandSet commands = new ItemCommandSet(ref DbConnectionManager.Connection);
                commands.DataAdapter.SelectCommand = commands.GetSelectMortgageItemByManProcId();
                DbAdapterHelper.AddParameter(commands.DataAdapter.SelectCommand, StringTable.LocalText649(), id, DbType.Guid);
                DebtAccount result = new DebtAccount();
                commands.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.aLp(), ex);
            }
        }

        /// <summary>
        /// Writes every pending change of ItemList in three passes, each sending one GetChanges
        /// copy through the adapter: Added rows, then Modified, then Deleted. All three commands
        /// are enlisted first, since each pass uses a different one. Unlike InsertRecords, no
        /// derived fields or sort code are filled, and the rows in account keep their states
        /// because only copies are written.
        /// </summary>
        public static void SaveChanges(DebtAccount account, IDbTransaction transaction = null)
        {
            ItemCommandSet commands = new ItemCommandSet(ref DbConnectionManager.Connection);
            try
            {
                if (transaction == null)
                {
                    commands.Transaction = commands.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    commands.Transaction = transaction;
                }
                commands.DataAdapter.InsertCommand.Transaction = commands.Transaction;
                commands.DataAdapter.UpdateCommand.Transaction = commands.Transaction;
                commands.DataAdapter.DeleteCommand.Transaction = commands.Transaction;
                // GetChanges is called twice per state, once to test for null and once to pass a
                // fresh copy; the order puts new rows in before updates and removes deleted rows
                // last.
                if (account.ItemList.GetChanges(DataRowState.Added) != null)
                {
                    DbAdapterHelper.UpdateTable(commands.DataAdapter, account.ItemList.GetChanges(DataRowState.Added));
                }
                if (account.ItemList.GetChanges(DataRowState.Modified) != null)
                {
                    DbAdapterHelper.UpdateTable(commands.DataAdapter, account.ItemList.GetChanges(DataRowState.Modified));
                }
                if (account.ItemList.GetChanges(DataRowState.Deleted) != null)
                {
                    DbAdapterHelper.UpdateTable(commands.DataAdapter, account.ItemList.GetChanges(DataRowState.Deleted));
                }
                if (transaction == null)
                {
                    commands.Transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                // Only a transaction this method opened is rolled back; a caller's transaction is
                // left as it is for the caller to handle, unlike InsertRecords and UpdateRecords,
                // which roll back whichever transaction they used.
                if (transaction == null)
                {
                    commands.Transaction?.Rollback();
                }
                throw new DataAccessException(StringTable.aLQ(), ex);
            }
        }
    }
}
