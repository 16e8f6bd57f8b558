/*
 * Reads and writes rows of a typed registry data set (its CreditorRegistry, Creditor, Creditor2
 * and CreditorAccount tables) through adapters built on the connection held by
 * DbConnectionManager. The Sync*Tree methods copy one row, plus the chain of rows it links to,
 * from a source data set into a target data set. They rewrite the copies' id columns and record
 * copied ids in a list shared across calls, so repeats are skipped. SaveEntityChanges works inside
 * one transaction. It either saves modified rows and deletes ledger and gateway records of
 * inactive ones, or builds a copy of a head row, inserts it and walks the chain of linked rows to
 * clear fields, flag the first one and pass its identifier and the new one to reassign or
 * propagate helpers. The Load*, DeleteRecord and UpdateRecordStatus* methods bind Guid parameters
 * to a named adapter command, fill a new data set or execute it, and wrap failures in
 * DataAccessException, while CountLinkedRows returns a count with no catch.
 */
namespace DataAccess {
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;
    using System.Runtime.CompilerServices;
    using Microsoft.VisualBasic.CompilerServices;

    public partial class AmountQueries {
        /// <summary>
        ///копирование всех зависимых объектов и структуры
        ///</summary>
        private static void SyncEntityTree(global::App.Data2.ChildAdapter adapter, global::CreditorRegistry.CreditorRegistryDataSet source, global::CreditorRegistry.CreditorRegistryDataSet target, global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow row, Guid ownerId, List<Guid> copiedIds) {
            // Copies the row at most once per copiedIds list: the caller passes the same list
            // across calls, and this method adds the head row and every chain row it copies.
            // filter.Item is set here before the IsSameCode and IsSameCodeCopy predicates are used
            // below.
            CodeFilter filter = new CodeFilter(default(CodeFilter));
            filter.Item = row;
            // The scan does not stop at the first hit; the flag ends false if the id appears
            // anywhere in copiedIds, and an empty list leaves it true.
            bool isNew = true;
            foreach (Guid id in copiedIds) {
                if ((id == filter.Item.Identifier)) {
                    isNew = false;
                }
            }
            if ((isNew == true)) {
                ContactChainCursor cursor = new ContactChainCursor(default(ContactChainCursor));
                global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow copy = CreateNewItem(target);
                // ItemArray brings over every column, Identifier included, so the copy keeps the
                // source row's identifier and the id columns set below are derived from it.
                copy.ItemArray = filter.Item.ItemArray;
                if ((filter.Item.IsGroupNull() == false)) {
                    // Only rows with a non-null Group are looked up; when several target rows
                    // satisfy IsSameCode the loop leaves ReferenceId3 from the last one, and with
                    // none it keeps the value copied from the source.
                    foreach (global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow match in target.CreditorRegistry.Where(new Func<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow, bool>(filter.IsSameCode))) {
                        copy.ReferenceId3 = match.BranchId;
                    }
                }
                // BranchId and OwnerId2 point at the copy's own identifier, making it the root of
                // its branch; chain copies below receive this BranchId as their ProfileId.
                copy.BranchId = copy.Identifier;
                copy.OwnerId2 = copy.Identifier;
                if ((filter.Item.IsGroupNull() == false)) {
                    // Runs after BranchId is reassigned; any match found by IsSameCodeCopy
                    // overrides the ReferenceId3 set by the first lookup, again with the last
                    // match winning.
                    foreach (global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow match in target.CreditorRegistry.Where(new Func<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow, bool>(filter.IsSameCodeCopy))) {
                        copy.ReferenceId3 = match.BranchId;
                    }
                }
                // Column37 is the link the chain walk follows; it is cleared on the copied head so
                // the copy carries no such link.
                if ((copy.IsColumn37Null() == false)) {
                    copy.SetColumn37Null();
                }
                copiedIds.Add(filter.Item.Identifier);
                target.CreditorRegistry.AddRow(copy);
                cursor.Item = filter.Item;
                Guid parentId = copy.BranchId;
                // The walk starts at the source row and looks in the source data set for the row
                // IsParent accepts, copying each one reached. It stops when no row matches,
                // because ElementAtOrDefault(0) then yields null, or when the row reached has a
                // null Column37.
                while (((cursor.Item != null) && (cursor.Item.IsColumn37Null() == false))) {
                    // Only the first matching source row is taken, even if IsParent accepts
                    // several.
                    cursor.Item = source.CreditorRegistry.Where(new Func<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow, bool>(cursor.IsParent)).ElementAtOrDefault(0);
                    if ((cursor.Item != null)) {
                        copy = CreateNewItem(target);
                        copy.ItemArray = cursor.Item.ItemArray;
                        // Each chain copy is keyed on its own identifier, while ProfileId ties it
                        // to the head copy. For a head copy with BranchId H and chain rows A then
                        // B, both copies get ProfileId H; B's copy does not get A.
                        copy.BranchId = cursor.Item.Identifier;
                        copy.OwnerId2 = cursor.Item.Identifier;
                        copy.AgentId = cursor.Item.Identifier;
                        copy.ProfileId = parentId;
                        copy.GroupId = cursor.Item.GroupId;
                        // Cleared on every chain copy as on the head, so none of the copies keep
                        // the link.
                        if ((copy.IsColumn37Null() == false)) {
                            copy.SetColumn37Null();
                        }
                        target.CreditorRegistry.AddRow(copy);
                        copiedIds.Add(cursor.Item.Identifier);
                    }
                }
                // One Update call writes every pending change of the whole target data set, not
                // only the rows added here; it runs only when the head row was new.
                adapter.DataAdapter.Update(target);
            }
        }

        /// <summary>
        ///копирование всех зависимых объектов и структуры
        ///</summary>
        private static void SyncContactTree(global::App.Data2.HistoryStore adapter, global::CreditorRegistry.CreditorRegistryDataSet source, global::CreditorRegistry.CreditorRegistryDataSet target, global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow2 row, Guid ownerId, List<Guid> copiedIds) {
            // Same copy-once pattern as SyncEntityTree for a Creditor2 row keyed on RegistryId;
            // copiedIds grows with the head and with each chain row.
            bool isNew = true;
            foreach (Guid id in copiedIds) {
                if ((id == row.RegistryId)) {
                    isNew = false;
                }
            }
            if ((isNew == true)) {
                KeyFilter cursor = new KeyFilter(default(KeyFilter));
                global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow2 copy = global::DataAccess.LedgerRepository.CreateEntry(target);
                copy.ItemArray = row.ItemArray;
                // TypeId and GroupId refer to the copy's own RegistryId, brought over by
                // ItemArray; chain copies take this GroupId as their ParentId.
                copy.TypeId = copy.RegistryId;
                copy.GroupId = copy.RegistryId;
                // Cole is the link the walk below follows, so it is cleared on the head copy.
                if ((copy.IsColeNull() == false)) {
                    copy.SetColeNull();
                }
                target.Creditor2.AddRow(copy);
                copiedIds.Add(row.RegistryId);
                cursor.Item = row;
                Guid parentId = copy.GroupId;
                // Follows the source chain through KeyFilter.IsSameKey, taking the first match
                // each time, until nothing matches or the row reached has a null Cole.
                while (((cursor.Item != null) && (cursor.Item.IsColeNull() == false))) {
                    cursor.Item = source.Creditor2.Where(new Func<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow2, bool>(cursor.IsSameKey)).ElementAtOrDefault(0);
                    if ((cursor.Item != null)) {
                        copy = global::DataAccess.LedgerRepository.CreateEntry(target);
                        copy.ItemArray = cursor.Item.ItemArray;
                        copy.GroupId = cursor.Item.RegistryId;
                        copy.TypeId = cursor.Item.RegistryId;
                        copy.OwnerId = cursor.Item.RegistryId;
                        // Every chain copy points ParentId at the head copy, not at the previous
                        // chain row.
                        copy.ParentId = parentId;
                        target.Creditor2.AddRow(copy);
                        // Cole is cleared after AddRow here; the row is already in the table, so
                        // the change is still written by the Update below.
                        if ((copy.IsColeNull() == false)) {
                            copy.SetColeNull();
                        }
                        copiedIds.Add(cursor.Item.RegistryId);
                    }
                }
                // Writes all pending changes of the target data set through the HistoryStore
                // adapter.
                adapter.DataAdapter.Update(target);
            }
        }

        /// <summary>
        ///копирование всех зависимых объектов и структуры
        ///</summary>
        private static void SyncAddressTree(global::App.Data2.AddressAdapterSet adapter, global::CreditorRegistry.CreditorRegistryDataSet source, global::CreditorRegistry.CreditorRegistryDataSet target, global::CreditorRegistry.CreditorRegistryDataSet.CreditorAccountRow row, Guid ownerId, List<Guid> copiedIds) {
            // Same copy-once pattern for a CreditorAccount row keyed on Key, with Column6 as the
            // link the chain walk follows.
            bool isNew = true;
            foreach (Guid id in copiedIds) {
                if ((id == row.Key)) {
                    isNew = false;
                }
            }
            if ((isNew == true)) {
                AddressChainCursor cursor = new AddressChainCursor(default(AddressChainCursor));
                global::CreditorRegistry.CreditorRegistryDataSet.CreditorAccountRow copy = global::DataAccess.DataGateway.CreateRecord(target);
                copy.ItemArray = row.ItemArray;
                // AccountId and CurrencyId refer to the copy's own Key; CurrencyId is what each
                // chain copy receives as OwnerId.
                copy.AccountId = copy.Key;
                copy.CurrencyId = copy.Key;
                if ((copy.IsColumn6Null() == false)) {
                    copy.SetColumn6Null();
                }
                target.CreditorAccount.AddRow(copy);
                copiedIds.Add(row.Key);
                cursor.Item = row;
                Guid parentId = copy.CurrencyId;
                // Walks source rows chosen by AddressChainCursor.IsSameType, first match only,
                // until none matches or the row reached has a null Column6.
                while (((cursor.Item != null) && (cursor.Item.IsColumn6Null() == false))) {
                    cursor.Item = source.CreditorAccount.Where(new Func<global::CreditorRegistry.CreditorRegistryDataSet.CreditorAccountRow, bool>(cursor.IsSameType)).ElementAtOrDefault(0);
                    if ((cursor.Item != null)) {
                        copy = global::DataAccess.DataGateway.CreateRecord(target);
                        copy.ItemArray = cursor.Item.ItemArray;
                        // Chain copies key AccountId, CurrencyId and BranchId on their own Key,
                        // and each points OwnerId at the head copy.
                        copy.AccountId = cursor.Item.Key;
                        copy.CurrencyId = cursor.Item.Key;
                        copy.BranchId = cursor.Item.Key;
                        copy.OwnerId = parentId;
                        target.CreditorAccount.AddRow(copy);
                        if ((copy.IsColumn6Null() == false)) {
                            copy.SetColumn6Null();
                        }
                        copiedIds.Add(cursor.Item.Key);
                    }
                }
                // The AddressAdapterSet adapter writes all pending changes of the target data set.
                adapter.DataAdapter.Update(target);
            }
        }

        /// <summary>
        /// Runs the link-update command inside the given transaction, with linkId bound to
        /// LinkIdParam and recordId to IdParam, each converted by ToDbValue; there is no catch, so
        /// failures reach the caller unwrapped.
        /// </summary>
        private static void ExecuteEntityLinkUpdate(global::App.Data2.ChildAdapter adapter, IDbTransaction transaction, Guid recordId, Guid linkId) {
            adapter.LinkUpdateCommand().Transaction = transaction;
            global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.LinkUpdateCommand(), global::App.Resources.StringTable.LinkIdParam(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(linkId)));
            global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.LinkUpdateCommand(), global::App.Resources.StringTable.IdParam(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(recordId)));
            adapter.LinkUpdateCommand().ExecuteNonQuery();
        }

        /// <summary>
        /// Fills a new data set through SelectRecordCommand, binding id to ParentIdParam. With no
        /// transaction passed, it opens a ReadCommitted transaction on the shared connection and
        /// commits it after the fill; with one passed, it joins that transaction and leaves
        /// committing to the caller.
        /// </summary>
        public static global::CreditorRegistry.CreditorRegistryDataSet LoadRecord(Guid id, IDbTransaction transaction = null) {
            global::App.Data2.ChildAdapter adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
            try {
                if ((transaction == null)) {
                    adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else {
                    adapter.Transaction = transaction;
                }
                global::CreditorRegistry.CreditorRegistryDataSet result = new global::CreditorRegistry.CreditorRegistryDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectRecordCommand();
                adapter.DataAdapter.SelectCommand.Transaction = adapter.Transaction;
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, global::App.Resources.StringTable.ParentIdParam(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(id)));
                adapter.DataAdapter.Fill(result);
                if ((transaction == null)) {
                    adapter.Transaction.Commit();
                }
                return result;
            }
            catch (Exception ex) {
                // SetProjectError records the exception in the Visual Basic runtime's Err state
                // before it is wrapped.
                ProjectData.SetProjectError(ex);
                // adapter.Transaction is the caller's transaction when one was supplied, so a
                // failed load rolls back the caller's earlier work in it before
                // DataAccessException is thrown.
                adapter.Transaction.Rollback();
                throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadRecordError(), ex);
            }
        }

        /// <summary>
        /// Runs SelectFilteredCommand with localId, parentId and ownerId bound, outside any
        /// transaction; errors are rethrown with the LoadFilteredError message.
        /// </summary>
        public static global::CreditorRegistry.CreditorRegistryDataSet LoadRecordFiltered(Guid localId, Guid parentId, Guid ownerId) {
            try {
                global::App.Data2.ChildAdapter adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
                global::CreditorRegistry.CreditorRegistryDataSet result = new global::CreditorRegistry.CreditorRegistryDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectFilteredCommand();
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, global::App.Resources.StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(localId)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, global::App.Resources.StringTable.ParentIdParam(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(parentId)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, global::App.Resources.StringTable.OwnerIdParam(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(ownerId)));
                adapter.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadFilteredError(), ex);
            }
        }

        /// <summary>
        /// Same transaction handling as LoadRecord, using SelectByPairCommand with localId and
        /// pairId; a failure rolls back the transaction this call began or the one supplied.
        /// </summary>
        public static global::CreditorRegistry.CreditorRegistryDataSet LoadRecordByPair(Guid localId, Guid pairId, IDbTransaction transaction = null) {
            global::App.Data2.ChildAdapter adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
            try {
                if ((transaction == null)) {
                    adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else {
                    adapter.Transaction = transaction;
                }
                global::CreditorRegistry.CreditorRegistryDataSet result = new global::CreditorRegistry.CreditorRegistryDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectByPairCommand();
                adapter.DataAdapter.SelectCommand.Transaction = adapter.Transaction;
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, global::App.Resources.StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(localId)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, global::App.Resources.StringTable.PairIdParam(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(pairId)));
                adapter.DataAdapter.Fill(result);
                if ((transaction == null)) {
                    adapter.Transaction.Commit();
                }
                return result;
            }
            catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                adapter.Transaction.Rollback();
                throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadByPairError(), ex);
            }
        }

        /// <summary>
        /// Same transaction handling as LoadRecord, using SelectByKeysCommand; failures carry the
        /// same LoadRecordError message.
        /// </summary>
        public static global::CreditorRegistry.CreditorRegistryDataSet LoadRecordByKeys(Guid localId, Guid keyId, IDbTransaction transaction = null) {
            global::App.Data2.ChildAdapter adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
            try {
                if ((transaction == null)) {
                    adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else {
                    adapter.Transaction = transaction;
                }
                global::CreditorRegistry.CreditorRegistryDataSet result = new global::CreditorRegistry.CreditorRegistryDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectByKeysCommand();
                adapter.DataAdapter.SelectCommand.Transaction = adapter.Transaction;
                // Unlike the other loaders, the Guids are passed directly instead of through
                // RecordHelper.ToDbValue, and keyId is bound before localId.
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, global::App.Resources.StringTable.KeyIdParam(), keyId);
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, global::App.Resources.StringTable.LocalText649(), localId);
                adapter.DataAdapter.Fill(result);
                if ((transaction == null)) {
                    adapter.Transaction.Commit();
                }
                return result;
            }
            catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                adapter.Transaction.Rollback();
                throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadRecordError(), ex);
            }
        }

        /// <summary>
        ///копирование всех зависимых объектов и структуры
        ///</summary>
        /// <param name="source">
        ///    параметры существующей ревизии 
        ///</param>
        /// <param name="target">
        ///    параметры создаваемой ревизии 
        ///</param>
        public static void SaveEntityChanges(global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow source, global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow target, bool afterCopy, global::CreditorRegistry.CreditorRegistryDataSet changes, IDbTransaction transaction = null, bool commit = true) {
            // The three adapters share the connection, and each command used here is set to the
            // single transaction held by adapter, so the master insert, updates, deletes and copy
            // insert commit or roll back together. With commit true, a supplied transaction is
            // also committed here.
            global::App.Data2.ChildAdapter adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
            global::App.Data2.HistoryStore contactAdapter = new global::App.Data2.HistoryStore(ref global::App.Data4.DbConnectionManager.Connection);
            global::App.Data2.AddressAdapterSet addressAdapter = new global::App.Data2.AddressAdapterSet(ref global::App.Data4.DbConnectionManager.Connection);
            try {
                if ((transaction == null)) {
                    adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else {
                    adapter.Transaction = transaction;
                }
                // These commands must carry the transaction before any call below uses them; the
                // insert commands are enlisted only in the copy branch.
                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                contactAdapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                addressAdapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                adapter.DataAdapter.SelectCommand.Transaction = adapter.Transaction;
                // A CreditorId that differs between the two rows triggers InsertMasterRecord and
                // SaveChildRecords before either branch runs.
                if ((target.CreditorId != source.CreditorId)) {
                    InsertMasterRecord(changes, adapter);
                    SaveChildRecords(source, afterCopy, adapter.Transaction, source.City2);
                }
                // A head row has Identifier equal to ProfileId. For a head, afterCopy true takes
                // the copy branch and afterCopy false calls ClearDemandChain, then saves in place.
                // A non-head always saves in place without ClearDemandChain.
                bool isHead = (source.Identifier == source.ProfileId);
                bool makeCopy = (isHead && afterCopy);
                global::CreditorRegistry.CreditorRegistryDataSet modified;
                if ((makeCopy == false)) {
                    if (isHead) {
                        ClearDemandChain(source, adapter);
                    }
                    // GetChanges returns null when no row is Modified; the empty data set used
                    // instead makes the Update and the loop below do nothing.
                    modified = (global::CreditorRegistry.CreditorRegistryDataSet)changes.GetChanges(DataRowState.Modified) ?? new global::CreditorRegistry.CreditorRegistryDataSet();
                    adapter.DataAdapter.Update(modified);
                    // The target row's owning data set is reloaded for source.CreditorId inside
                    // the transaction, then ApplyDetailChanges numbers and dates its detail rows.
                    global::CreditorRegistry.CreditorRegistryDataSet targetSet = (global::CreditorRegistry.CreditorRegistryDataSet)target.Table.DataSet;
                    DataSetLoader2.LoadDataSetInTransaction(source.CreditorId, targetSet, adapter.Transaction);
                    ApplyDetailChanges(source, targetSet, adapter.Transaction);
                    // Only rows in the modified set are checked; each inactive one has its ledger
                    // entries and gateway records deleted by identifier in the same transaction.
                    foreach (global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow row in modified.CreditorRegistry) {
                        if ((row.IsActive == false)) {
                            global::DataAccess.LedgerRepository.DeleteByKey(row.Identifier, adapter.Transaction);
                            global::DataAccess.DataGateway.DeleteRecordById(row.Identifier, adapter.Transaction);
                        }
                    }
                }
                else {
                    adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
                    adapter.PostInsertCommand().Transaction = adapter.Transaction;
                    global::CreditorRegistry.CreditorRegistryDataSet copySet = (global::CreditorRegistry.CreditorRegistryDataSet)target.Table.DataSet;
                    DataSetLoader2.LoadDataSetInTransaction(source.CreditorId, copySet, adapter.Transaction);
                    ApplyDetailChanges(source, copySet, adapter.Transaction);
                    // The new row is added to copySet before CopyItemFields fills it. Rank,
                    // ParentId and ReferenceId3 are copied only when source's Column41, Column34
                    // and Group checks report a value, and City2 always starts empty.
                    global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow copy = CreateNewItem(copySet);
                    copySet.CreditorRegistry.AddRow(copy);
                    CopyItemFields(source, copy);
                    if ((source.IsColumn41Null() == false)) {
                        copy.Rank = source.Rank;
                    }
                    copy.City2 = string.Empty;
                    copy.Amount = source.Amount;
                    if ((source.IsColumn34Null() == false)) {
                        copy.ParentId = source.ParentId;
                    }
                    if ((source.IsGroupNull() == false)) {
                        copy.ReferenceId3 = source.ReferenceId3;
                    }
                    copy.Fee2 = source.Fee2;
                    // The copy's IsActive, as left by the steps above, decides whether the source
                    // row's ledger and gateway records are deleted.
                    if ((copy.IsActive == false)) {
                        global::DataAccess.LedgerRepository.DeleteByKey(source.Identifier, adapter.Transaction);
                        global::DataAccess.DataGateway.DeleteRecordById(source.Identifier, adapter.Transaction);
                    }
                    // The copy is written only when source's Column47 is set. If loading
                    // source.ClassId finds no row, InsertEntityRow walks from source.Identifier
                    // along ContractId links. Otherwise InsertEntityRowWithTx walks from
                    // source.ClassId along ClassId links.
                    if ((source.IsColumn47Null() == false)) {
                        if ((LoadRecord(source.ClassId, adapter.Transaction).CreditorRegistry.RowCount == 0)) {
                            InsertEntityRow(copy, adapter, copySet, source.Identifier, source.CreditorId, source.City2, contactAdapter, addressAdapter);
                        }
                        else {
                            InsertEntityRowWithTx(copy, adapter, copySet, source.ClassId, source.CreditorId, source.City2, contactAdapter, addressAdapter, adapter.Transaction);
                        }
                    }
                }
                // With commit false the transaction stays open for the caller, even when this
                // method started it.
                if ((commit == true)) {
                    adapter.Transaction.Commit();
                }
            }
            catch (Exception ex) {
                // A failure in either branch rolls back the transaction this call began or the one
                // supplied, and is rethrown as DataAccessException with SaveError.
                ProjectData.SetProjectError(ex);
                adapter.Transaction.Rollback();
                throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.SaveError(), ex);
            }
        }

        /// <summary>
        /// Only for an active item: for each Creditor row, a null Value3 gets SequenceNumber from
        /// GetNextCountByType and a null Value4 gets Number from GetNextNumber with an empty Guid.
        /// Each row is then written with UpdateEntry in the transaction. An inactive item leaves
        /// every detail row untouched.
        /// </summary>
        private static void ApplyDetailChanges(global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow item, global::CreditorRegistry.CreditorRegistryDataSet dataSet, IDbTransaction transaction) {
            foreach (global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow detail in dataSet.Creditor) {
                if (item.IsActive) {
                    if (detail.IsValue3Null()) {
                        detail.SequenceNumber = DataSetLoader2.GetNextCountByType(detail.RecordId, detail.LinkId, detail.TypeCode, transaction);
                    }
                    if (detail.IsValue4Null()) {
                        detail.Number = DataSetLoader2.GetNextNumber(detail.RecordId, detail.TypeCode, detail.SubTypeCode, default(System.Guid), transaction);
                    }
                    // Entry dates are capped at item.StartDate2: a null Value5 or a date later
                    // than StartDate2 becomes StartDate2, while an earlier or equal date is kept;
                    // an entry three days after the start date is moved back to it.
                    if ((detail.IsValue5Null() || (DateTime.Compare(detail.EntryDate, item.StartDate2) > 0))) {
                        detail.EntryDate = item.StartDate2;
                    }
                    DataSetLoader2.UpdateEntry(detail, transaction);
                }
            }
        }

        /// <summary>
        ///создание ревизии, копирующей все данные для дальнейшего ее заполнения
        ///</summary>
        private static void InsertEntityRow(global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow row, global::App.Data2.ChildAdapter adapter, global::CreditorRegistry.CreditorRegistryDataSet dataSet, Guid sourceId, Guid creditorId, string note, global::App.Data2.HistoryStore contactAdapter, global::App.Data2.AddressAdapterSet addressAdapter) {
            // default(Guid) is Guid.Empty, so both checks test the same value; any non-empty
            // creditorId replaces the row's CreditorId.
            if (((creditorId != default(Guid)) && (creditorId != System.Guid.Empty))) {
                row.CreditorId = creditorId;
            }
            // The new row leaves with Column38, Column36 and Column37 null and IsVerified false,
            // carrying none of those values from the source.
            row.SetColumn38Null();
            row.SetColumn36Null();
            row.SetColumn37Null();
            row.IsVerified = false;
            // GetChanges(Added) holds every added row of dataSet, not only this one, so other
            // pending inserts are written by the same call before PostInsertCommand runs.
            adapter.DataAdapter.Update(dataSet.GetChanges(DataRowState.Added));
            adapter.PostInsertCommand().ExecuteNonQuery();
            PropagateEntityUpdate(sourceId, row.Identifier, adapter, note, contactAdapter, addressAdapter);
        }

        /// <summary>
        /// Walks from startId along ContractId links, one database row per step, using the
        /// adapter's current SelectCommand. Every row reached has Ordinal and Serial cleared, and
        /// Owner cleared if inactive. Only the first (level 0) is marked verified, takes note as
        /// City2 when note is not null, and has ReassignEntries, ReassignNotes and ReassignItems
        /// called with its identifier and newId. For start S whose Column37 leads to P with a null
        /// Column37, two rows are updated.
        /// </summary>
        private static void PropagateEntityUpdate(Guid startId, Guid newId, global::App.Data2.ChildAdapter adapter, string note, global::App.Data2.HistoryStore contactAdapter, global::App.Data2.AddressAdapterSet addressAdapter) {
            Guid currentId = startId;
            int level = 0;
            // currentId becomes Guid.Empty only after a row with a null Column37 is reached.
            while ((currentId != default(System.Guid))) {
                global::CreditorRegistry.CreditorRegistryDataSet loaded = new global::CreditorRegistry.CreditorRegistryDataSet();
                // Parameters are cleared each pass so the select binds only the current id instead
                // of gaining one per step.
                adapter.DataAdapter.SelectCommand.Parameters.Clear();
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, global::App.Resources.StringTable.IdParam(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(currentId)));
                adapter.DataAdapter.Fill(loaded);
                // Index 0 assumes the id exists; an empty fill throws here, which in
                // SaveEntityChanges rolls back the whole transaction.
                global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow item = loaded.CreditorRegistry[0];
                item.SetOrdinalNull();
                item.SetSerialNull();
                if ((item.IsActive == false)) {
                    item.SetOwnerNull();
                }
                if ((level == 0)) {
                    item.IsVerified = true;
                    if ((note != null)) {
                        item.City2 = note;
                    }
                    ReassignEntries(item.Identifier, newId, contactAdapter, adapter.Transaction);
                    ReassignNotes(item.Identifier, newId, addressAdapter, adapter.Transaction);
                    ReassignItems(item.Identifier, newId, adapter, adapter.Transaction);
                }
                // Saves this step's Modified rows in the adapter's transaction before following
                // the next link.
                adapter.DataAdapter.Update(loaded.GetChanges(DataRowState.Modified));
                if (item.IsColumn37Null()) {
                    currentId = default(System.Guid);
                }
                else {
                    currentId = item.ContractId;
                }
                level = (level + 1);
            }
        }

        /// <summary>
        ///копирование всех зависимых объектов и структуры
        ///</summary>
        private static void InsertEntityRowWithTx(global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow row, global::App.Data2.ChildAdapter adapter, global::CreditorRegistry.CreditorRegistryDataSet dataSet, Guid sourceId, Guid creditorId, string note, global::App.Data2.HistoryStore contactAdapter, global::App.Data2.AddressAdapterSet addressAdapter, IDbTransaction transaction) {
            // Same preparation and insert as InsertEntityRow, but the walk runs through
            // PropagateEntityUpdateWithTx with the explicit transaction and a supplier id.
            if (((creditorId != default(Guid)) && (creditorId != System.Guid.Empty))) {
                row.CreditorId = creditorId;
            }
            row.SetColumn38Null();
            row.SetColumn36Null();
            row.SetColumn37Null();
            row.IsVerified = false;
            adapter.DataAdapter.Update(dataSet.GetChanges(DataRowState.Added));
            adapter.PostInsertCommand().ExecuteNonQuery();
            // supplierId stays Guid.Empty when Column45 is null, and PropagateEntityOwner is then
            // skipped.
            Guid supplierId = global::System.Guid.Empty;
            if ((row.IsColumn45Null() == false)) {
                supplierId = row.SupplierId;
            }
            PropagateEntityUpdateWithTx(sourceId, row.Identifier, supplierId, adapter, note, contactAdapter, addressAdapter, transaction);
        }

        /// <summary>
        /// Walks from startId along ClassId links (Column47), loading each step with LoadRecord in
        /// the given transaction, so nothing is committed here. At level 0 it calls
        /// PropagateContactOwner and PropagateAddressOwner with the current id and newId, and
        /// PropagateEntityOwner with supplierId when that is not empty.
        /// </summary>
        private static void PropagateEntityUpdateWithTx(Guid startId, Guid newId, Guid supplierId, global::App.Data2.ChildAdapter adapter, string note, global::App.Data2.HistoryStore contactAdapter, global::App.Data2.AddressAdapterSet addressAdapter, IDbTransaction transaction) {
            Guid currentId = startId;
            int level = 0;
            while ((currentId != default(Guid))) {
                // LoadRecord rolls back the supplied transaction on failure, which also undoes the
                // insert made by InsertEntityRowWithTx.
                global::CreditorRegistry.CreditorRegistryDataSet loaded = LoadRecord(currentId, transaction);
                // An empty load sets currentId to Guid.Empty and the foreach below runs zero
                // times, ending the walk without an exception.
                if ((loaded.CreditorRegistry.RowCount == 0)) {
                    currentId = default(Guid);
                }
                foreach (global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow item in loaded.CreditorRegistry) {
                    item.SetOrdinalNull();
                    item.SetSerialNull();
                    if ((item.IsActive == false)) {
                        item.SetOwnerNull();
                    }
                    if ((level == 0)) {
                        item.IsVerified = true;
                        if ((note != null)) {
                            item.City2 = note;
                        }
                        PropagateContactOwner(currentId, newId, contactAdapter, adapter.Transaction);
                        PropagateAddressOwner(currentId, newId, addressAdapter, adapter.Transaction);
                        if ((supplierId != System.Guid.Empty)) {
                            PropagateEntityOwner(currentId, supplierId, adapter, adapter.Transaction);
                        }
                    }
                    adapter.DataAdapter.Update(loaded.GetChanges(DataRowState.Modified));
                    // A null Column47 ends the walk; otherwise the row's ClassId is the next step,
                    // and with several rows loaded the last one decides.
                    if (item.IsColumn47Null()) {
                        currentId = default(System.Guid);
                    }
                    else {
                        currentId = item.ClassId;
                    }
                }
                level = (level + 1);
            }
        }

        /// <summary>
        /// Loads Creditor2 rows for id with DateTime.MaxValue as the date argument, sets each AltId
        /// to ownerId and saves the modified rows; finding none issues no update.
        /// </summary>
        private static void PropagateContactOwner(Guid id, Guid ownerId, global::App.Data2.HistoryStore adapter, IDbTransaction transaction) {
            global::CreditorRegistry.CreditorRegistryDataSet loaded = new global::CreditorRegistry.CreditorRegistryDataSet();
            global::DataAccess.LedgerRepository.FillByGuidAndDateAlt(id, DateTime.MaxValue, loaded, transaction);
            if ((loaded.Creditor2.RowCount > 0)) {
                foreach (global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow2 row in loaded.Creditor2) {
                    row.AltId = ownerId;
                }
                adapter.DataAdapter.Update(loaded.GetChanges(DataRowState.Modified));
            }
        }

        /// <summary>
        /// Same pattern for CreditorAccount rows found by FillByOwner, setting RefKey to ownerId.
        /// </summary>
        private static void PropagateAddressOwner(Guid id, Guid ownerId, global::App.Data2.AddressAdapterSet adapter, IDbTransaction transaction) {
            global::CreditorRegistry.CreditorRegistryDataSet loaded = new global::CreditorRegistry.CreditorRegistryDataSet();
            global::DataAccess.DataGateway.FillByOwner(id, loaded, transaction);
            if ((loaded.CreditorAccount.RowCount > 0)) {
                foreach (global::CreditorRegistry.CreditorRegistryDataSet.CreditorAccountRow row in loaded.CreditorAccount) {
                    row.RefKey = ownerId;
                }
                adapter.DataAdapter.Update(loaded.GetChanges(DataRowState.Modified));
            }
        }

        /// <summary>
        /// Same pattern for CreditorRegistry rows found by LoadByLink, setting ReferenceId3 to
        /// ownerId.
        /// </summary>
        private static void PropagateEntityOwner(Guid id, Guid ownerId, global::App.Data2.ChildAdapter adapter, IDbTransaction transaction) {
            global::CreditorRegistry.CreditorRegistryDataSet loaded = new global::CreditorRegistry.CreditorRegistryDataSet();
            LoadByLink(id, loaded, transaction);
            if ((loaded.CreditorRegistry.RowCount > 0)) {
                foreach (global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow row in loaded.CreditorRegistry) {
                    row.ReferenceId3 = ownerId;
                }
                adapter.DataAdapter.Update(loaded.GetChanges(DataRowState.Modified));
            }
        }

        /// <summary>
        /// Fills from SelectEntityRecordsCommand with localId and parentId, outside any
        /// transaction; failures become DataAccessException with LoadEntitiesError.
        /// </summary>
        public static global::CreditorRegistry.CreditorRegistryDataSet LoadEntityRecords(Guid localId, Guid parentId) {
            try {
                global::App.Data2.ChildAdapter adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
                global::CreditorRegistry.CreditorRegistryDataSet result = new global::CreditorRegistry.CreditorRegistryDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectEntityRecordsCommand();
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, global::App.Resources.StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(localId)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, global::App.Resources.StringTable.ParentIdParam(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(parentId)));
                adapter.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadEntitiesError(), ex);
            }
        }

        /// <summary>
        /// Points CountLinkedCommand at the shared connection, binds localId, parentId and id, and
        /// returns its scalar through Conversions.ToInteger. There is no transaction and no catch,
        /// so database errors surface as they are.
        /// </summary>
        public static int CountLinkedRows(Guid localId, Guid parentId, Guid id) {
            global::App.Data2.ChildAdapter adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
            adapter.CountLinkedCommand().Connection = global::App.Data4.DbConnectionManager.Connection;
            global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.CountLinkedCommand(), global::App.Resources.StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(localId)));
            global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.CountLinkedCommand(), global::App.Resources.StringTable.ParentIdParam(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(parentId)));
            global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.CountLinkedCommand(), global::App.Resources.StringTable.IdParam(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(id)));
            return Conversions.ToInteger(RuntimeHelpers.GetObjectValue(adapter.CountLinkedCommand().ExecuteScalar()));
        }

        /// <summary>
        /// Fills from SelectLinkedCommand with parentId and id, outside any transaction.
        /// </summary>
        public static global::CreditorRegistry.CreditorRegistryDataSet LoadLinkedRecords(Guid parentId, Guid id) {
            try {
                global::App.Data2.ChildAdapter adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
                global::CreditorRegistry.CreditorRegistryDataSet result = new global::CreditorRegistry.CreditorRegistryDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectLinkedCommand();
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, global::App.Resources.StringTable.ParentIdParam(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(parentId)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, global::App.Resources.StringTable.IdParam(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(id)));
                adapter.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.LoadLinkedError(), ex);
            }
        }

        /// <summary>
        /// DeleteRecordCommand is assigned to the adapter's UpdateCommand and run directly with
        /// ExecuteNonQuery, not through DataAdapter.Update, outside any transaction.
        /// </summary>
        public static void DeleteRecord(Guid id) {
            try {
                global::App.Data2.ChildAdapter adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
                adapter.DataAdapter.UpdateCommand = adapter.DeleteRecordCommand();
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, global::App.Resources.StringTable.IdParam(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(id)));
                adapter.DataAdapter.UpdateCommand.ExecuteNonQuery();
            }
            catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.DeleteError(), ex);
            }
        }

        /// <summary>
        /// Runs UpdateStatusCommand with ownerId, status and id bound, outside any transaction;
        /// failures become DataAccessException with UpdateStatusError.
        /// </summary>
        public static void UpdateRecordStatus(byte status, Guid id, Guid ownerId) {
            try {
                global::App.Data2.ChildAdapter adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
                adapter.DataAdapter.UpdateCommand = adapter.UpdateStatusCommand();
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, global::App.Resources.StringTable.OwnerIdParam(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(ownerId)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, global::App.Resources.StringTable.StatusParam(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(status)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, global::App.Resources.StringTable.IdParam(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(id)));
                adapter.DataAdapter.UpdateCommand.ExecuteNonQuery();
            }
            catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.UpdateStatusError(), ex);
            }
        }

        /// <summary>
        /// Same as UpdateRecordStatus, but it runs UpdateStatusAltCommand and binds parentId where
        /// that method binds ownerId.
        /// </summary>
        public static void UpdateRecordStatusAlt(byte status, Guid id, Guid parentId) {
            try {
                global::App.Data2.ChildAdapter adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
                adapter.DataAdapter.UpdateCommand = adapter.UpdateStatusAltCommand();
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, global::App.Resources.StringTable.ParentIdParam(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(parentId)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, global::App.Resources.StringTable.StatusParam(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(status)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, global::App.Resources.StringTable.IdParam(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(id)));
                adapter.DataAdapter.UpdateCommand.ExecuteNonQuery();
            }
            catch (Exception ex) {
                ProjectData.SetProjectError(ex);
                throw new global::DataSync.DataAccessException(global::App.Resources.StringTable.UpdateStatusError(), ex);
            }
        }

        /// <summary>
        /// True for any code below 11, negatives included, and for 41 through 44: 10 and 43 give
        /// true, while 11, 40 and 45 give false.
        /// </summary>
        public static bool IsOutOfSpecialRange(long code) {
            return ((code < 11) || ((code >= 41) && (code <= 44)));
        }

        /// <summary>
        /// Inclusive at both ends: 11 and 15 give true, 10 and 16 false.
        /// </summary>
        public static bool IsInMidRange(long code) {
            return ((code >= 11) && (code <= 15));
        }

        public static bool IsCodeOneHundred(long code) {
            return (code == 100);
        }

        /// <summary>
        /// True only when kind is 3 and code is 3, 10, 43, 44 or 50: (43, 3) gives true, while (43,
        /// 2) and (11, 3) give false.
        /// </summary>
        public static bool IsSpecialPair(long code, long kind) {
            return ((kind == 3) 
                        && (((code == 3) 
                            || ((code == 10) 
                            || ((code == 43) 
                            || ((code == 44) 
                            || (code == 50)))))));
        }

        /// <summary>
        /// Loads by sourceId when it is set; otherwise it loads by ownerId and both codes through
        /// FillFiltered. Neither load uses a transaction. It then tests for any CreditorRegistry
        /// row matching a filter formatted from MatchFilterFormat, with matchText as argument 0 and
        /// matchId as argument 1.
        /// </summary>
        public static bool HasMatchingRow(Guid ownerId, Guid sourceId, byte firstCode, byte secondCode, Guid matchId, string matchText) {
            global::CreditorRegistry.CreditorRegistryDataSet loaded = new global::CreditorRegistry.CreditorRegistryDataSet();
            if ((sourceId != System.Guid.Empty)) {
                FillBySource(sourceId, loaded, null);
            }
            else {
                FillFiltered(ownerId, firstCode, secondCode, loaded, true, null);
            }
            return (loaded.CreditorRegistry.Select(System.String.Format(global::App.Resources.StringTable.MatchFilterFormat(), matchText, matchId)).Length > 0);
        }

        /// <summary>
        /// Casts each DataRow to CreditorRow, throwing InvalidCastException for a row of another
        /// type, and returns a new list sorted by RecordComparer. The input array is unchanged, an
        /// empty array gives an empty list, and List.Sort is unstable, so rows ranked equal may
        /// swap.
        /// </summary>
        public static List<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow> SortDetailRows(DataRow[] rows) {
            List<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow> result = rows.Cast<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow>().ToList();
            result.Sort(new global::Comparers.RecordComparer());
            return result;
        }

        /// <summary>
        /// Same conversion for CreditorRegistryRow, ordered by ItemComparer.
        /// </summary>
        public static List<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow> SortEntityRows(DataRow[] rows) {
            List<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow> result = rows.Cast<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow>().ToList();
            result.Sort(new global::Comparers.ItemComparer());
            return result;
        }

        /// <summary>
        /// Same conversion for CreditorRow2, ordered by ItemDetailComparer.
        /// </summary>
        public static List<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow2> SortContactRows(DataRow[] rows) {
            List<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow2> result = rows.Cast<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow2>().ToList();
            result.Sort(new global::Comparers.ItemDetailComparer());
            return result;
        }

        /// <summary>
        /// Same conversion for CreditorAccountRow, ordered by DetailComparer.
        /// </summary>
        public static List<global::CreditorRegistry.CreditorRegistryDataSet.CreditorAccountRow> SortAddressRows(DataRow[] rows) {
            List<global::CreditorRegistry.CreditorRegistryDataSet.CreditorAccountRow> result = rows.Cast<global::CreditorRegistry.CreditorRegistryDataSet.CreditorAccountRow>().ToList();
            result.Sort(new global::Comparers.DetailComparer());
            return result;
        }
    }
}
