/*
 * Saves, relinks and deletes creditor registry rows ("demands") that form chains: each row's
 * ContractId points to the next row and AgentId to the previous one, while ProfileId holds the
 * chain's root Identifier. SaveDemand inserts new rows with their audit, history and account rows
 * in one transaction. SaveDemandChanges either updates rows in place or puts a new root in front
 * of an existing chain, moving child entries to it and renumbering ledger and account rows.
 * SynchronizeDemandItems takes rows out of their chains by joining their neighbours, then deletes
 * them. The private chain walkers share one adapter, and with it the caller's transaction, so
 * commit and rollback stay with the public entry points.
 */
using System;
using System.Data;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Runtime.CompilerServices;

using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

using GARTARO.EFRSB.DB.DAO;

using AppointmentSync;
using DataSync;
using App.Data;
using App.Data2;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using AmaCore;
using OBVEVO.Domain;

namespace DataAccess
{
    public partial class AmountQueries
    {
        /// <summary>
        /// Decides whether a demand may be removed. It returns true when there is no registry row,
        /// when the first row's Token is null, or when the creditor's Value15 is null. Otherwise it
        /// returns whether the creditor's Key equals its SessionId.
        /// </summary>
        public static bool CanRemoveDemand(CreditorRegistryDataSet data, IDbTransaction transaction)
        {

            // With no registry rows there is nothing to guard, so removal is allowed.
            if (data.Registries.Count == 0) return true;
            CreditorRegistryDataSet.CreditorRegistryRow firstRow = data.Registries[0];

            // A null Token on the first row allows removal without looking at the creditor.
            if (firstRow.IsTokenNull()) return true;

            // A creditor row already in the data set is used as is; the database is read only when
            // none is present.
            if (data.Creditors.Count > 0)
            {
                if (data.Creditors[0].IsValue15Null())
                    return true;
                else
                    return data.Creditors[0].Key == data.Creditors[0].SessionId;
            }

            // The creditor is loaded into a separate data set inside the caller's transaction, so
            // the passed data set is left untouched.
            CreditorRegistryDataSet loaded = new CreditorRegistryDataSet();
            DataSetLoader2.LoadDataSetInTransaction(firstRow.CreditorId, loaded, transaction);

            if (loaded.Creditors.Count == 0)
                return true;

            if (loaded.Creditors[0].IsValue15Null())
                return true;
            else
                return loaded.Creditors[0].Key == loaded.Creditors[0].SessionId;
        }

        /// <summary>
        /// Inserts the added row as the new head in front of the chain that starts at nextId, then
        /// rewrites that chain to belong to the new row. If nextId is empty, the row gets no link,
        /// and nothing is written or walked here.
        /// </summary>
        private static void SaveDemandItem(CreditorRegistryDataSet.CreditorRegistryRow row, ChildAdapter itemAdapter, CreditorRegistryDataSet data, Guid nextId, Guid creditorId, string city, HistoryStore historyAdapter, AddressAdapterSet addressAdapter)
        {
            // Only a non-empty creditorId overwrites the row's CreditorId; otherwise the row keeps
            // its current creditor.
            if (creditorId != Guid.Empty && creditorId != Guid.Empty)
                row.CreditorId = creditorId;

            // The code treats a null Column37 as "no ContractId", so an empty nextId is stored as
            // null rather than as an all-zero Guid.
            if (nextId == Guid.Empty)
                row.SetColumn37Null();
            else
                row.ContractId = nextId;

            // A new head has no predecessor, so the Column38 flag paired with AgentId is cleared
            // along with Column36.
            row.SetColumn38Null();
            row.SetColumn36Null();

            if (nextId != Guid.Empty)
            {
                // Only added rows are sent. GetChanges returns null when nothing was added, so the
                // caller must have added the row to data first.
                itemAdapter.DataAdapter.Update(data.GetChanges(DataRowState.Added));
                itemAdapter.PostUpdateCommand.ExecuteNonQuery();

                // The new row's Identifier becomes the owner of every row in the old chain.
                SaveItemChain(row, row.Identifier, nextId, itemAdapter, city, historyAdapter, addressAdapter);
            }

        }

        /// <summary>
        /// Walks the chain from firstId along ContractId, one database row per pass, and writes
        /// each row back before following its link. Every row gets ProfileId = ownerId and the
        /// owner's IsActive and IsExempt values. Only the first row (index 0) gets AgentId =
        /// ownerId and takes over its child records.
        /// </summary>
        private static void SaveItemChain(CreditorRegistryDataSet.CreditorRegistryRow row, Guid ownerId, Guid firstId, ChildAdapter itemAdapter, string city, HistoryStore historyAdapter, AddressAdapterSet addressAdapter)
        {
            Guid nextId = firstId;
            int index = 0;
            // The loop ends only when a fetched row has a null Column37, so the stored links must
            // end.
            while (nextId != Guid.Empty)
            {
                CreditorRegistryDataSet itemData = new CreditorRegistryDataSet();
                // The select command is shared across passes, so old parameters are cleared before
                // the next id is bound. Registries[0] assumes that id exists.
                itemAdapter.DataAdapter.SelectCommand.Parameters.Clear();
                DbAdapterHelper.AddValueParameter(itemAdapter.DataAdapter.SelectCommand, StringTable.IdParam(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(nextId)));
                itemAdapter.DataAdapter.Fill(itemData);
                CreditorRegistryDataSet.CreditorRegistryRow item = itemData.Registries[0];

                // Ordinal and Serial are nulled on every chain row, so they must be set again
                // later if they are needed.
                item.ProfileId = ownerId;
                item.IsActive = row.IsActive;
                item.IsExempt = row.IsExempt;
                item.SetOrdinalNull();
                item.SetSerialNull();

                // Inactive rows lose their Owner value; active rows keep it.
                if (!item.IsActive)
                {
                    item.SetOwnerNull();
                }

                // Index 0 is the old head. Pointing its AgentId at the owner makes the new row its
                // predecessor. For example, a chain B→C with new row A becomes A→B→C, with
                // B.AgentId = A.
                if (index == 0)
                {
                    item.AgentId = ownerId;

                    if (city != null)
                        item.City2 = city;

                    // History entries, account rows and linked registry rows that point at the old
                    // head are moved to the owner, all inside the adapter's transaction.
                    ReassignEntries(item.Identifier, ownerId, historyAdapter, itemAdapter.Transaction);
                    ReassignNotes(item.Identifier, ownerId, addressAdapter, itemAdapter.Transaction);
                    ReassignItems(item.Identifier, ownerId, itemAdapter, itemAdapter.Transaction);

                }

                // The row is written before the loop moves on, because the next pass loads into a
                // fresh data set.
                itemAdapter.DataAdapter.Update(itemData.GetChanges(DataRowState.Modified));

                // The link is read after the write; none of the code above changes ContractId.
                if (item.IsColumn37Null())
                    nextId = Guid.Empty;
                else
                    nextId = item.ContractId;

                index++;
            }

        }

        /// <summary>
        /// Works like SaveDemandItem, but the chain head is the existing parent row, so the new row
        /// is put in front of the parent. The creditor is taken from the parent only when the
        /// parent's Token is not null and its CreditorId is non-empty.
        /// </summary>
        private static void SaveItemWithParent(CreditorRegistryDataSet.CreditorRegistryRow row, ChildAdapter itemAdapter, CreditorRegistryDataSet data, CreditorRegistryDataSet.CreditorRegistryRow parent, HistoryStore historyAdapter, AddressAdapterSet addressAdapter)
        {
            if (!parent.IsTokenNull() && parent.CreditorId != Guid.Empty)
                row.CreditorId = parent.CreditorId;

            // An empty parent Identifier leaves the new row unlinked and skips both the insert and
            // the walk.
            if (parent.Identifier == Guid.Empty)
                row.SetColumn37Null();
            else
                row.ContractId = parent.Identifier;

            row.SetColumn38Null();
            row.SetColumn36Null();

            // The new row is inserted before the walk, so the rows that are relinked to its
            // Identifier point at an existing record.
            if (parent.Identifier != Guid.Empty)
            {
                itemAdapter.DataAdapter.Update(data.GetChanges(DataRowState.Added));
                itemAdapter.PostUpdateCommand.ExecuteNonQuery();

                // The walk starts at the parent itself, so the parent becomes the second row in
                // the chain.
                SaveItemChainFromParent(row, parent, itemAdapter, historyAdapter, addressAdapter);
            }

        }

        /// <summary>
        /// Same walk as SaveItemChain, but the owner is the new row and the first row's City2 and
        /// DueDate come from the parent instead of from an argument.
        /// </summary>
        private static void SaveItemChainFromParent(CreditorRegistryDataSet.CreditorRegistryRow row, CreditorRegistryDataSet.CreditorRegistryRow parent, ChildAdapter itemAdapter, HistoryStore historyAdapter, AddressAdapterSet addressAdapter)
        {
            Guid nextId = parent.Identifier;
            int index = 0;
            while (nextId != Guid.Empty)
            {
                CreditorRegistryDataSet itemData = new CreditorRegistryDataSet();
                itemAdapter.DataAdapter.SelectCommand.Parameters.Clear();
                DbAdapterHelper.AddValueParameter(itemAdapter.DataAdapter.SelectCommand, StringTable.IdParam(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(nextId)));
                itemAdapter.DataAdapter.Fill(itemData);
                CreditorRegistryDataSet.CreditorRegistryRow item = itemData.Registries[0];

                // Every row reached from the parent gets the new row's Identifier as its
                // ProfileId, so the new row becomes the root.
                item.ProfileId = row.Identifier;
                item.IsActive = row.IsActive;
                item.IsExempt = row.IsExempt;
                item.SetOrdinalNull();
                item.SetSerialNull();

                if (!item.IsActive)
                {
                    item.SetOwnerNull();
                }

                // Only the parent (index 0) gets AgentId and takes over child records; later rows
                // keep their predecessor links.
                if (index == 0)
                {
                    item.AgentId = row.Identifier;

                    // City2 is copied only when the parent's Grade null flag is clear, and DueDate
                    // only when its Field07 flag is clear. These are the same pairings
                    // CopyItemFields uses.
                    if (!parent.IsGradeNull())
                        item.City2 = parent.City2;

                    if (!parent.IsField07Null())
                        item.DueDate = parent.DueDate;

                    ReassignEntries(item.Identifier, row.Identifier, historyAdapter, itemAdapter.Transaction);
                    ReassignNotes(item.Identifier, row.Identifier, addressAdapter, itemAdapter.Transaction);
                    ReassignItems(item.Identifier, row.Identifier, itemAdapter, itemAdapter.Transaction);

                }

                itemAdapter.DataAdapter.Update(itemData.GetChanges(DataRowState.Modified));

                if (item.IsColumn37Null())
                    nextId = Guid.Empty;
                else
                    nextId = item.ContractId;

                index++;
            }

        }

        /// <summary>
        /// Pushes the root row's IsActive and IsExempt values down to every later row in its chain
        /// and clears their Ordinal and Serial. It does not touch links, ProfileId or the root row
        /// itself.
        /// </summary>
        private static void ClearDemandChain(CreditorRegistryDataSet.CreditorRegistryRow row, ChildAdapter itemAdapter)
        {
            CreditorRegistryDataSet itemData = new CreditorRegistryDataSet();
            Guid nextId = Guid.Empty;
            // A root without a ContractId has no chain, and the loop does not run.
            if (!row.IsColumn37Null())
            {
                nextId = row.ContractId;
            }

            // One data set is reused; Clear empties it at the top of each pass, so Registries[0]
            // is always the row just fetched.
            while (nextId != Guid.Empty)
            {
                itemData.Clear();
                itemAdapter.DataAdapter.SelectCommand.Parameters.Clear();
                DbAdapterHelper.AddValueParameter(itemAdapter.DataAdapter.SelectCommand, StringTable.IdParam(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(nextId)));
                itemAdapter.DataAdapter.Fill(itemData);
                CreditorRegistryDataSet.CreditorRegistryRow item = itemData.Registries[0];

                // The next id is taken before the row is changed, so the walk follows the stored
                // link.
                if (item.IsColumn37Null())
                    nextId = Guid.Empty;
                else
                    nextId = item.ContractId;


                if (item.IsActive != row.IsActive)
                {
                    item.IsActive = row.IsActive;
                }

                item.IsExempt = row.IsExempt;
                item.SetOrdinalNull();
                item.SetSerialNull();

                // Only modified rows are sent, and the update is skipped when GetChanges returns
                // null.
                DataSet changes = itemData.GetChanges(DataRowState.Modified);
                if (changes != null)
                    itemAdapter.DataAdapter.Update(changes);
            }
        }

        /// <summary>
        /// Moves every ledger entry of one registry row to another by setting AltId to newId.
        /// DateTime.MaxValue as the date bound makes the fill include entries of any date. With no
        /// entries, nothing is written.
        /// </summary>
        private static void ReassignEntries(Guid id, Guid newId, HistoryStore historyAdapter, IDbTransaction transaction)
        {
            CreditorRegistryDataSet data = new CreditorRegistryDataSet();
            LedgerRepository.FillByGuidAndDate(id, DateTime.MaxValue, data, transaction);

            if (data.CreditorEntries.Count > 0)
            {
                foreach (CreditorRegistryDataSet.CreditorRow2 entry in data.CreditorEntries)
                {
                    entry.AltId = newId;
                }

                // The history adapter writes only the modified entries, in the caller's
                // transaction.
                historyAdapter.DataAdapter.Update(data.GetChanges(DataRowState.Modified));
            }

        }

        /// <summary>
        /// Same move for account rows: each row loaded by FillByIdAlternate gets RefKey = newId.
        /// </summary>
        private static void ReassignNotes(Guid id, Guid newId, AddressAdapterSet addressAdapter, IDbTransaction transaction)
        {
            CreditorRegistryDataSet data = new CreditorRegistryDataSet();
            DataGateway.FillByIdAlternate(id, data, transaction);

            if (data.CreditorAccounts.Count > 0)
            {
                foreach (CreditorRegistryDataSet.CreditorAccountRow account in data.CreditorAccounts)
                {
                    account.RefKey = newId;
                }

                addressAdapter.DataAdapter.Update(data.GetChanges(DataRowState.Modified));
            }
        
        }

        /// <summary>
        /// Same move for registry rows found through LoadByLink: each one gets ReferenceId3 =
        /// newId. They are written through the item adapter.
        /// </summary>
        private static void ReassignItems(Guid id, Guid newId, ChildAdapter itemAdapter, IDbTransaction transaction)
        {
            CreditorRegistryDataSet data = new CreditorRegistryDataSet();
            LoadByLink(id, data, transaction);

            if (data.Registries.Count > 0)
            {
                foreach (CreditorRegistryDataSet.CreditorRegistryRow item in data.Registries)
                {
                    item.ReferenceId3 = newId;
                }

                itemAdapter.DataAdapter.Update(data.GetChanges(DataRowState.Modified));
            }                            
        }

        /// <summary>
        /// Inserts a set of new demands (reopen false) or writes reopened ones (reopen true) in one
        /// ReadCommitted transaction. Registry rows, audit entries, ledger history and account rows
        /// are written in that order. Any failure rolls everything back and is rethrown as
        /// DataAccessException.
        /// </summary>
        public static void SaveDemand(CreditorRegistryDataSet data, ManagerProcedureDataSet.ManagerProcedureRow procedure, bool reopen = false)
        {
            IDbTransaction transaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
            try
            {
                ClaimRegistryDataAccess claimAdapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);

                // Claim rows are checked and saved only for new demands. When reopening, the claim
                // adapter is created but gets no transaction and is not used.
                if (!reopen)
                {
                    claimAdapter.Transaction = transaction;
                    claimAdapter.DataAdapter.InsertCommand.Transaction = claimAdapter.Transaction;
                    claimAdapter.UpdateIsRootCommand.Transaction = claimAdapter.Transaction;

                    string message = string.Empty;
                    // CanDelete fills message by reference. A false result aborts the whole save
                    // with that message, and the catch block rolls back.
                    if (!DataSetLoader2.CanDelete(data, claimAdapter.Transaction, ref message))
                    {
                        throw new Exception(message);
                    }

                    claimAdapter.DataAdapter.Update(data);
                    // UpdateIsRootCommand runs right after the claim rows are written, inside the
                    // same transaction.
                    claimAdapter.UpdateIsRootCommand.ExecuteNonQuery();
                }

                // The item adapter's insert and post-update commands are tied to the transaction
                // before any item is written.
                ChildAdapter itemAdapter = new ChildAdapter(ref DbConnectionManager.Connection);
                itemAdapter.PostUpdateCommand.Transaction = transaction;
                itemAdapter.DataAdapter.InsertCommand.Transaction = transaction;
                itemAdapter.PostUpdateCommand.Transaction = transaction;

                AuditStore audit = new AuditStore();

                // Whether the procedure's debtor has a default debtor is passed on to the
                // declension of the audit title.
                bool hasDefaultDebtor = DebtorRepository.HasDefaultDebtor(procedure.DebtorId, transaction);

                if (!reopen)
                {
                    // New demands need at least one creditor row; every registry row is stamped
                    // with the first creditor's Key.
                    CreditorRegistryDataSet.CreditorRow creditor = (CreditorRegistryDataSet.CreditorRow)data.Creditors.Rows[0];
                    Guid creditorKey = creditor.Key;

                    foreach (CreditorRegistryDataSet.CreditorRegistryRow item in data.Registries)
                    {
                        item.CreditorId = creditorKey;
                        // ParentId records the current user on each new row.
                        item.ParentId = ChangeTracker.Current().UserId();

                        string details = string.Format(StringTable.ManagerAssignedFormat(), creditor.Status, item.StartDate2.ToShortDateString(), item.Fee2);
                        string title = StringTable.ManagerAssignedPrefix() + TextUtils.DeclineCompoundNumber(creditor.KindCode, creditor.SubkindCode, hasDefaultDebtor, Declension.Padezh.Genitive);
                        audit.AddEntry(item, title, details, ChangeTracker.Current().UserId(), procedure.IdentifierValue4, false, false);
                    }
                }
                else
                {
                    // Reopened rows keep their creditor and ParentId; only an audit entry is added
                    // for each row.
                    foreach (CreditorRegistryDataSet.CreditorRegistryRow item in data.Registries)
                    {
                        string details = string.Format(StringTable.ReopenedFormat(), item.StartDate2.ToShortDateString(), item.Fee2);
                        audit.AddEntry(item, StringTable.ReopenedTitle(), details, ChangeTracker.Current().UserId(), procedure.IdentifierValue4, false, false);
                    }
                }

                // Items are written first. The audit entries are saved next, then
                // PostUpdateCommand runs, all in the same transaction.
                itemAdapter.DataAdapter.Update(data);
                audit.Save(transaction);
                itemAdapter.PostUpdateCommand.ExecuteNonQuery();

                HistoryStore historyAdapter = new HistoryStore(ref DbConnectionManager.Connection);
                historyAdapter.DataAdapter.InsertCommand.Transaction = transaction;
                // The first registry row's Identifier is the target for ledger entries and account
                // rows. Registries must hold at least one row.
                Guid firstId = ((CreditorRegistryDataSet.CreditorRegistryRow)data.Registries.Rows[0]).Identifier;

                // Only entries whose ColA null flag is set get AltId assigned; the others keep
                // their link.
                foreach (CreditorRegistryDataSet.CreditorRow2 entry in data.CreditorEntries)
                {
                    if (entry.IsColANull())
                        entry.AltId = firstId;
                }

                historyAdapter.DataAdapter.Update(data);
                historyAdapter.SelectPayments.Transaction = transaction;
                historyAdapter.SelectPayments.ExecuteNonQuery();

                AddressAdapterSet addressAdapter = new AddressAdapterSet(ref DbConnectionManager.Connection);
                addressAdapter.DataAdapter.InsertCommand.Transaction = transaction;
                // Every account row is pointed at the first registry row, with no condition.
                foreach (CreditorRegistryDataSet.CreditorAccountRow account in data.CreditorAccounts)
                {
                    account.RefKey = firstId;
                }
                addressAdapter.DataAdapter.Update(data);
                addressAdapter.PostUpdateCommand.Transaction = transaction;
                addressAdapter.PostUpdateCommand.ExecuteNonQuery();

                // Nothing is visible to other connections until this commit, because every adapter
                // above shares the transaction.
                transaction.Commit();
            }
            catch (Exception exception)
            {
                // The VB project error is set for compatibility before rolling back; the original
                // exception stays as the inner exception.
                ProjectData.SetProjectError(exception);
                transaction.Rollback();
                throw new DataAccessException(StringTable.SaveDemandsError(), exception);
            }

        }

        /// <summary>
        /// Sets a flag on one registry row through SetFlagCommand, binding the value 1 and the id.
        /// If no transaction is passed, it opens and commits its own.
        /// </summary>
        public static void MarkDemandInactive(Guid id, IDbTransaction transaction = null)
        {
            ChildAdapter itemAdapter = new ChildAdapter(ref DbConnectionManager.Connection);

            // The adapter's Transaction is either new (owned here) or the caller's; the owner is
            // tested again before committing.
            if (transaction == null)
                itemAdapter.Transaction = itemAdapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
            else
                itemAdapter.Transaction = transaction;

            try
            {
                itemAdapter.SetFlagCommand.Transaction = itemAdapter.Transaction;

                DbAdapterHelper.AddValueParameter(itemAdapter.SetFlagCommand, StringTable.CachedString757(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(1)));

                DbAdapterHelper.AddValueParameter(itemAdapter.SetFlagCommand, StringTable.IdParam(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));

                itemAdapter.SetFlagCommand.ExecuteNonQuery();

                // A caller's transaction is left open so the caller can commit it with its other
                // work.
                if (transaction == null)
                    itemAdapter.Transaction.Commit();

            }
            catch (Exception exception)
            {
                // On failure the adapter's transaction is rolled back, even when the caller
                // supplied it, and the exception is not rethrown, so the method returns normally.
                ProjectData.SetProjectError(exception);
                itemAdapter.Transaction.Rollback();
                ProjectData.ClearProjectError();
            }

        }

        /// <summary>
        /// Runs two commands on the item adapter in one transaction: ClearFlagCommand, then
        /// ReplaceLinkCommand. A failure rolls back and throws DataAccessException.
        /// </summary>
        public static void SwapItemPositions(Guid firstId, Guid secondId, IDbTransaction transaction = null)
        {
            ChildAdapter itemAdapter = new ChildAdapter(ref DbConnectionManager.Connection);

            if (transaction == null)
                itemAdapter.Transaction = itemAdapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
            else
                itemAdapter.Transaction = transaction;

            try
            {
                // ClearFlagCommand binds secondId to both the replacement and the match parameters
                // and firstId to the id parameter.
                itemAdapter.ClearFlagCommand.Transaction = itemAdapter.Transaction;

                DbAdapterHelper.AddValueParameter(itemAdapter.ClearFlagCommand, StringTable.ReplacementIdParam(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(secondId)));

                DbAdapterHelper.AddValueParameter(itemAdapter.ClearFlagCommand, StringTable.MatchIdParam(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(secondId)));
                DbAdapterHelper.AddValueParameter(itemAdapter.ClearFlagCommand, StringTable.IdParam(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(firstId)));

                itemAdapter.ClearFlagCommand.ExecuteNonQuery();

                CreditorRegistryDataSet.CreditorRegistryRow first = LoadFirst(firstId, itemAdapter.Transaction);
                CreditorRegistryDataSet.CreditorRegistryRow second = LoadFirst(secondId, itemAdapter.Transaction);

                // ReplaceLinkCommand binds firstId as the previous id and secondId as the id,
                // after the first command has run in the same transaction.
                itemAdapter.ReplaceLinkCommand.Transaction = itemAdapter.Transaction;

                DbAdapterHelper.AddValueParameter(itemAdapter.ReplaceLinkCommand, StringTable.PreviousIdParam(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(firstId)));

                DbAdapterHelper.AddValueParameter(itemAdapter.ReplaceLinkCommand, StringTable.IdParam(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(secondId)));

                itemAdapter.ReplaceLinkCommand.ExecuteNonQuery();

                // As in MarkDemandInactive, only a transaction opened here is committed here.
                if (transaction == null)
                    itemAdapter.Transaction.Commit();

            }
            catch (Exception exception)
            {
                // Unlike MarkDemandInactive, the error is wrapped and rethrown after the rollback.
                ProjectData.SetProjectError(exception);

                itemAdapter.Transaction.Rollback();

                throw new DataAccessException(StringTable.ClearFlagError(), exception);
            }

        }

        /// <summary>
        /// Saves edits to a registry row and returns the Identifier of a newly created root, or
        /// Guid.Empty when none was created. original is the row's earlier version, and its data
        /// set is reused as the working set. With commit false, the caller must commit.
        /// </summary>
        public static Guid SaveDemandChanges(CreditorRegistryDataSet.CreditorRegistryRow row, CreditorRegistryDataSet.CreditorRegistryRow original, bool register, CreditorRegistryDataSet data, IDbTransaction transaction = null, bool commit = true)
        {
            ChildAdapter itemAdapter = new ChildAdapter(ref DbConnectionManager.Connection);
            HistoryStore historyAdapter = new HistoryStore(ref DbConnectionManager.Connection);
            AddressAdapterSet addressAdapter = new AddressAdapterSet(ref DbConnectionManager.Connection);
            Guid newId = Guid.Empty;

            try
            {
                // Create transaction

                if (transaction == null)
                    itemAdapter.Transaction = itemAdapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                else
                    itemAdapter.Transaction = transaction;

                // Update and select commands of all three adapters share one transaction, so the
                // ledger, account and registry writes commit or roll back together.
                itemAdapter.DataAdapter.UpdateCommand.Transaction = itemAdapter.Transaction;
                historyAdapter.DataAdapter.UpdateCommand.Transaction = itemAdapter.Transaction;
                addressAdapter.DataAdapter.UpdateCommand.Transaction = itemAdapter.Transaction;
                itemAdapter.DataAdapter.SelectCommand.Transaction = itemAdapter.Transaction;

                // A changed creditor first writes the master record and child records for the new
                // creditor.
                if (original.CreditorId != row.CreditorId)
                {
                    InsertMasterRecord(data, itemAdapter);
                    SaveChildRecords(row, register, itemAdapter.Transaction, row.City2);
                }

                // A row is its chain's root when its ProfileId equals its own Identifier.
                bool isRoot = row.Identifier == row.ProfileId;

                // Three cases. A non-root row is updated in place. A root with register false
                // updates its chain and is written in place. A root with register true gets a new
                // row in front of it, which becomes the root.
                if (!isRoot || !register)
                {
                    // Only a root pushes its IsActive and IsExempt values down its chain before
                    // the modified rows are written.
                    if (isRoot)
                        ClearDemandChain(row, itemAdapter);

                    CreditorRegistryDataSet changes = (CreditorRegistryDataSet)data.GetChanges(DataRowState.Modified);
                    itemAdapter.DataAdapter.Update(changes);

                    // Each modified row that ended up inactive loses its ledger entries and
                    // gateway records.
                    foreach (CreditorRegistryDataSet.CreditorRegistryRow changed in changes.Registries)
                    {
                        if (!changed.IsActive)
                        {
                            LedgerRepository.DeleteByKey(changed.Identifier, itemAdapter.Transaction);
                            DataGateway.DeleteRecordById(changed.Identifier, itemAdapter.Transaction);
                        }
                    }
                }
                else
                {
                    itemAdapter.DataAdapter.InsertCommand.Transaction = itemAdapter.Transaction;
                    itemAdapter.PostUpdateCommand.Transaction = itemAdapter.Transaction;

                    // The new row is built in the data set that holds original, after reloading
                    // the creditor into it inside the transaction.
                    CreditorRegistryDataSet source = (CreditorRegistryDataSet)original.Table.DataSet;

                    DataSetLoader2.LoadDataSetInTransaction(row.CreditorId, source, itemAdapter.Transaction);

                    CreditorRegistryDataSet.CreditorRow creditor = source.Creditors[0];

                    // The new row is added before its fields are copied, so it appears in the
                    // Added changes that SaveItemWithParent writes.
                    CreditorRegistryDataSet.CreditorRegistryRow newRow = CreateNewItem(source);

                    source.Registries.AddRow(newRow);

                    // CopyItemFields copies most values; the lines below set the fields it leaves
                    // out, or overwrite ones it sets.
                    CopyItemFields(row, newRow);

                    if (!row.IsColumn41Null())
                        newRow.Rank = row.Rank;
                    // The new root starts with an empty City2 and a null DueDate.
                    // SaveItemWithParent moves the edited row's City2 and DueDate onto that row as
                    // the chain's first item.
                    newRow.City2 = string.Empty;
                    newRow.SetField07Null();

                    if (!row.IsCategoryNull())
                        newRow.Amount = row.Amount;

                    if (!row.IsColumn34Null())
                        newRow.ParentId = row.ParentId;

                    if (!row.IsGroupNull())
                        newRow.ReferenceId3 = row.ReferenceId3;

                    newRow.Fee2 = row.Fee2;

                    // If the copied IsActive is false, the old row's ledger entries and gateway
                    // records are deleted before the chain is rebuilt.
                    if (!newRow.IsActive)
                    {
                        LedgerRepository.DeleteByKey(row.Identifier, itemAdapter.Transaction);
                        DataGateway.DeleteRecordById(row.Identifier, itemAdapter.Transaction);
                    }

                    // The edited row becomes the second row in the chain, and its entries,
                    // accounts and linked rows move to the new row.
                    SaveItemWithParent(newRow, itemAdapter, source, row, historyAdapter, addressAdapter);

                    newId = newRow.Identifier;

                    // For creditors with KindCode 3 or 10 and SubkindCode 1, the link ids between
                    // the old row and the new row are also reversed.
                    if ((creditor.KindCode == 3 || creditor.KindCode == 10) && creditor.SubkindCode == 1)
                    {
                        RecordRepository2.SetReversedLinkIds(row.Identifier, newRow.Identifier, itemAdapter.Transaction);
                    }
                }

                // The running balance is always recomputed for the edited row's ledger, whichever
                // branch ran. Ledger rows already moved to a new root are no longer found under
                // row.Identifier.
                CreditorRegistryDataSet ledger = new CreditorRegistryDataSet();
                LedgerRepository.FillByGuidAndDate(row.Identifier, DateTime.MaxValue, ledger, itemAdapter.Transaction);

                if (ledger.CreditorEntries.Count > 0)
                {

                    // The balance starts at Fee2 and each selected entry's Amount is subtracted in
                    // turn. For example, Fee2 100 with amounts 30 and 20 gives balances 70 and 50.
                    decimal balance;
                    balance = row.Fee2;

                    DateTime now = DateTime.Now;
                    long number;
                    
                    // The next free number for today is fetched once and then increased locally,
                    // one per entry that is numbered.
                    number = LedgerRepository.GetNextNumberForDate(now.Date, row.Identifier, itemAdapter.Transaction);

                    // Only entries passing HasWorkItem are counted. They are processed in the
                    // order the fill returned them.
                    foreach (var entry in ledger.CreditorEntries.Where(PredicateCache.Instance.HasWorkItem))
                    {
                        balance = decimal.Subtract(balance, entry.Amount);
                        entry.Balance = balance;

                        // A number of 0 or less disables numbering. Only entries whose ColB null
                        // flag is set get a number, so entries already numbered keep theirs. For
                        // example, starting at 7 with two such entries gives 7 and 8.
                        if (number > 0L)
                        {
                            if (entry.IsColBNull())
                            {
                                entry.Number = number;
                                number++;
                            }
                        }
                    }

                    DataSet ledgerChanges = ledger.GetChanges(DataRowState.Modified);
                    if (ledgerChanges != null)
                        historyAdapter.DataAdapter.Update(ledgerChanges);
                }

                // Account rows of the edited row are renumbered the same way, but all of them are
                // filtered and ordered.
                CreditorRegistryDataSet accounts = new CreditorRegistryDataSet();
                DataGateway.FillByIdAlternate(row.Identifier, accounts, itemAdapter.Transaction);

                if (accounts.CreditorAccounts.Count > 0)
                {
                    long number = DataGateway.GetNextNumber(row.Identifier, itemAdapter.Transaction);

                    // Paid and closed accounts are numbered in Created order, oldest first,
                    // starting at the next free number. For example, a start of 5 and three
                    // accounts gives 5, 6 and 7. Existing numbers are overwritten.
                    foreach (var account in accounts.CreditorAccounts.Where(PredicateCache.Instance.IsPaidAndClosed).OrderBy(PredicateCache.Instance.GetCreated))
                    {
                        if (number > 0L)
                        {
                            account.Number = number;
                            number++;
                        }
                    }

                    // When none of the accounts changed, no update is sent.
                    if (accounts.GetChanges(DataRowState.Modified) != null)
                    {
                        addressAdapter.DataAdapter.Update(accounts.GetChanges(DataRowState.Modified));
                    }
                }

                // ProcessAll runs inside the same transaction before the commit, so its work is
                // undone if anything above has failed.
                DataSetLoader2.ProcessAll(itemAdapter.Transaction);

                // commit controls the commit whoever opened the transaction, so a caller's
                // transaction is committed here when commit is true.
                if (commit)
                    itemAdapter.Transaction.Commit();
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);

                // A rollback also happens when the caller supplied the transaction. The error is
                // then wrapped in DataAccessException.
                itemAdapter.Transaction.Rollback();

                throw new DataAccessException(StringTable.AcceptDemandError(), exception);
            }

            // newId stays Guid.Empty unless the register-on-root branch ran.
            return newId;
        }

        /// <summary>
        /// Copies the editable fields from one registry row to another. A nullable column
        /// overwrites the target only when the source is not null, so null source values never
        /// clear the target. IsActive, IsVerified, StatusCode, Priority and IsArchived are copied
        /// without a check.
        /// </summary>
        public static void CopyItemFields(CreditorRegistryDataSet.CreditorRegistryRow source, CreditorRegistryDataSet.CreditorRegistryRow target)
        {

            // The null checks and the properties they guard have different names, for example
            // IsReferenceNull guards EndDate. Keep each pair together when editing.
            if (!source.IsReferenceNull())
                target.EndDate = source.EndDate;

            target.IsActive = source.IsActive;
            
            if (!source.IsTitleNull())
                target.StartDate2 = source.StartDate2;            

            if (!source.IsZoneNull())
                target.Rate = source.Rate;

            if (!source.IsTypeNull())
                target.Code = source.Code;

            if (!source.IsIndexNull())
                target.Phone = source.Phone;

            if (!source.IsKindNull())
                target.Title2 = source.Title2;

            if (!source.IsLevelNull())
                target.Address = source.Address;

            if (!source.IsGradeNull())
                target.City2 = source.City2;

            if (!source.IsField07Null())
                target.DueDate = source.DueDate;

            if (!source.IsOrdinalNull())
                target.Created = source.Created;

            if (!source.IsSerialNull())
                target.Notes = source.Notes;

            if (!source.IsOwnerNull())
                target.Count = source.Count;

            if (!source.IsColumn40Null())
                target.IsExempt = source.IsExempt;

            if (!source.IsSequenceNull())
                target.Name = source.Name;

            if (!source.IsPriorityNull())
                target.Total = source.Total;

            if (!source.IsVersionNull())
                target.Balance2 = source.Balance2;

            if (!source.IsColumn48Null())
                target.Language = source.Language;

            if (!source.IsColumn47Null())
                target.ClassId = source.ClassId;

            if (!source.IsColumn45Null())
                target.SupplierId = source.SupplierId;

            if (!source.IsGroupNull())
                target.ReferenceId3 = source.ReferenceId3;

            if (!source.IsField11Null())
                target.Rating = source.Rating;

            if (!source.IsField12Null())
                target.StartDate = source.StartDate;

            // These values are copied without a null check, so the source must hold a value in
            // each of them.
            target.IsVerified = source.IsVerified;
            target.StatusCode = source.StatusCode;
            target.Priority = source.Priority;

            target.IsArchived = source.IsArchived;

            if (!source.IsColumn51Null())
                target.CreatedDate = source.CreatedDate;

            if (!source.IsField28Null())
                target.Interest = source.Interest;

        }

        /// <summary>
        /// A narrower copy than CopyItemFields. It adds AccountId and PostalCode2 but leaves out
        /// Rate, Code, City2, DueDate, the links and the date fields. The same rule applies:
        /// nullable values overwrite the target only when not null.
        /// </summary>
        public static void CopyItemCoreFields(CreditorRegistryDataSet.CreditorRegistryRow source, CreditorRegistryDataSet.CreditorRegistryRow target)
        {
            if (!source.IsReferenceNull())
                target.EndDate = source.EndDate;

            target.IsActive = source.IsActive;

            if (!source.IsTitleNull())
                target.StartDate2 = source.StartDate2;

            if (!source.IsIndexNull())
                target.Phone = source.Phone;

            if (!source.IsKindNull())
                target.Title2 = source.Title2;

            if (!source.IsLevelNull())
                target.Address = source.Address;

            if (!source.IsColumn40Null())
                target.IsExempt = source.IsExempt;

            if (!source.IsColumn39Null())
                target.AccountId = source.AccountId;

            if (!source.IsSequenceNull())
                target.Name = source.Name;

            if (!source.IsField10Null())
                target.PostalCode2 = source.PostalCode2;

            if (!source.IsPriorityNull())
                target.Total = source.Total;

            if (!source.IsVersionNull())
                target.Balance2 = source.Balance2;

            if (!source.IsColumn48Null())
                target.Language = source.Language;

            target.StatusCode = source.StatusCode;
            target.Priority = source.Priority;

            if (!source.IsColumn51Null())
                target.CreatedDate = source.CreatedDate;

        }

        /// <summary>
        /// Deletes the given registry rows. It first clears their external links for the procedure,
        /// then joins each row's neighbours so the chains stay whole, deletes the rows, and cleans
        /// up claims until a pass finds nothing more to delete. Every element of items must be a
        /// CreditorRegistryRow, or the cast in the first loop throws.
        /// </summary>
        public static void SynchronizeDemandItems(IList items, bool flag)
        {
            ChildAdapter itemAdapter = new ChildAdapter(ref DbConnectionManager.Connection);
            HistoryStore historyAdapter = new HistoryStore(ref DbConnectionManager.Connection);
            AddressAdapterSet addressAdapter = new AddressAdapterSet(ref DbConnectionManager.Connection);

            try
            {
                // The items are copied into a local list so the loops below do not depend on the
                // caller's collection.
                ArrayList selected = new ArrayList();
                foreach (CreditorRegistryDataSet.CreditorRegistryRow item in items)
                {
                    selected.Add(item);
                }

                if (selected.Count > 0)
                {
                    // The procedure id is looked up from the first item only and applied to all of
                    // them. When it is empty, the link and DAO cleanup is skipped.
                    Guid procedureId = GetIdByKey(((CreditorRegistryDataSet.CreditorRegistryRow)selected[0]).Identifier);
                    if (procedureId != Guid.Empty)
                    {
                        EfrsbDemandDAO demandDao = new EfrsbDemandDAO(DbConnectionManager.Connection);

                        foreach (CreditorRegistryDataSet.CreditorRegistryRow item in selected)
                        {
                            // For a root row, every row that shares its ProfileId is cleaned up,
                            // not just the root. These calls pass a null transaction and run
                            // before the transaction below opens, so a later rollback does not
                            // undo them.
                            if (item.ProfileId == item.Identifier)
                            {
                                CreditorRegistryDataSet chain = new CreditorRegistryDataSet();
                                FillByKey(item.ProfileId, chain, null);

                                foreach (CreditorRegistryDataSet.CreditorRegistryRow linked in chain.Registries)
                                {
                                    RecordRepository2.SetLinkedIds(procedureId, linked.Identifier, null);
                                    demandDao.DoDeleteCommandByItemIdAndManProcId(linked.Identifier, procedureId, null);
                                }

                                continue;
                            }

                            // A non-root row is cleaned up on its own.
                            RecordRepository2.SetLinkedIds(procedureId, item.Identifier, null);
                            demandDao.DoDeleteCommandByItemIdAndManProcId(item.Identifier, procedureId, null);
                        }
                    }
                }

                // The transaction is opened with the provider's default isolation level. All
                // relinking and deletion below runs in it.
                itemAdapter.Transaction = itemAdapter.Connection.BeginTransaction();
                ((AdapterBase)itemAdapter).DeleteCommand.Transaction = itemAdapter.Transaction;
                ((AdapterBase)itemAdapter).UpdateCommand.Transaction = itemAdapter.Transaction;
                itemAdapter.DataAdapter.SelectCommand.Transaction = itemAdapter.Transaction;
                historyAdapter.DataAdapter.UpdateCommand.Transaction = itemAdapter.Transaction;
                addressAdapter.DataAdapter.UpdateCommand.Transaction = itemAdapter.Transaction;

                // Unlinking joins the two neighbours directly. For example, removing B from A→B→C
                // sets C.AgentId = A and A.ContractId = C. If B had no predecessor, C's Column38
                // is set to null.
                foreach (CreditorRegistryDataSet.CreditorRegistryRow item in selected)
                {
                    CreditorRegistryDataSet neighbour;

                    if (item.ProfileId == item.Identifier)
                    {
                        // A root is unlinked only when its Rank is 1. A root with no Rank, or any
                        // other Rank, goes straight to claim deletion.
                        if (!item.IsColumn41Null() && item.Rank == 1)
                        {
                            // The next row (ContractId) takes over this row's predecessor, or gets
                            // none. Registries[0] assumes that row exists.
                            if (!item.IsColumn37Null())
                            {
                                neighbour = new CreditorRegistryDataSet();
                                FillLogged(item.ContractId, neighbour, itemAdapter.Transaction, null);
                                if (item.IsColumn38Null())
                                    neighbour.Registries[0].SetColumn38Null();
                                else
                                    neighbour.Registries[0].AgentId = item.AgentId;
                                itemAdapter.DataAdapter.Update(neighbour.GetChanges(DataRowState.Modified));
                            }

                            // The previous row (AgentId) takes over this row's successor, or gets
                            // none.
                            if (!item.IsColumn38Null())
                            {
                                neighbour = new CreditorRegistryDataSet();
                                FillLogged(item.AgentId, neighbour, itemAdapter.Transaction, null);
                                if (item.IsColumn37Null())
                                    neighbour.Registries[0].SetColumn37Null();
                                else
                                    neighbour.Registries[0].ContractId = item.ContractId;
                                itemAdapter.DataAdapter.Update(neighbour.GetChanges(DataRowState.Modified));
                            }

                            // Rows loaded by LoadRecordsById for this root have their ContractId
                            // link cleared, and only rows that changed are written.
                            CreditorRegistryDataSet records = LoadRecordsById(item.Identifier, itemAdapter.Transaction);
                            foreach (CreditorRegistryDataSet.CreditorRegistryRow record in records.Registries)
                            {
                                record.SetColumn37Null();
                            }

                            DataSet changes = records.GetChanges(DataRowState.Modified);
                            if (changes != null)
                                itemAdapter.DataAdapter.Update(changes);
                        }

                        // Root rows are removed through the claim path; non-root rows go through
                        // ExecuteWithIdParameter.
                        ProcessClaimDeletion(item, itemAdapter.Transaction);
                    }
                    else
                    {
                        // Non-root rows are unlinked the same way, with no Rank condition.
                        if (!item.IsColumn37Null())
                        {
                            neighbour = new CreditorRegistryDataSet();
                            FillLogged(item.ContractId, neighbour, itemAdapter.Transaction, null);
                            if (item.IsColumn38Null())
                                neighbour.Registries[0].SetColumn38Null();
                            else
                                neighbour.Registries[0].AgentId = item.AgentId;
                            itemAdapter.DataAdapter.Update(neighbour.GetChanges(DataRowState.Modified));
                        }

                        if (!item.IsColumn38Null())
                        {
                            neighbour = new CreditorRegistryDataSet();
                            FillLogged(item.AgentId, neighbour, itemAdapter.Transaction, null);
                            if (item.IsColumn37Null())
                                neighbour.Registries[0].SetColumn37Null();
                            else
                                neighbour.Registries[0].ContractId = item.ContractId;
                            itemAdapter.DataAdapter.Update(neighbour.GetChanges(DataRowState.Modified));
                        }

                        ExecuteWithIdParameter(itemAdapter, item.Identifier);
                    }
                }

                // After the per-item work, all claim rows are deleted in the same transaction.
                DeleteAllClaimRows(itemAdapter.Transaction);

                // The flag starts true so that at least one pass runs. Each pass sets it again by
                // reference, and the loop stops on the first pass that reports no deletions.
                bool hasDeletions = true;
                while (hasDeletions)
                {
                    LoadClaimsAndFlagDeletions(itemAdapter.Transaction, ref hasDeletions);
                }

                DataSetLoader2.ProcessAll(itemAdapter.Transaction);
                itemAdapter.Transaction.Commit();
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                // The transaction is null if the failure came before BeginTransaction, for example
                // during the link cleanup, so the rollback is skipped then.
                if (itemAdapter.Transaction != null)
                    itemAdapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.DeleteDemandsError(), exception);
            }
        }

    }
}
