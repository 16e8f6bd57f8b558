/*
 * Posts registry items to the creditor entry that matches a procedure, a type and a subtype, and
 * moves items between such entries. It also copies chains of creditor rows together with their
 * items, contacts and addresses. DeleteEntry, UpdateEntry and DeleteRow each open their own
 * ReadCommitted transaction on the shared DbConnectionManager.Connection. PostEntry and
 * IsEntryPosted pass null transactions. PropagateChanges enlists its commands in the transaction
 * the caller supplies and hands the copying to CopyRows. Delegates cached in static fields of
 * PredicateCache are shared by every call.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using AmaCore;
using App.Data;
using App.Data2;
using App.Data4;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataSync;

namespace DataAccess
{
    public partial class AmountQueries
    {
        /// <summary>
        /// Posts a copy of item to the creditor entry for the procedure, the item's StatusCode and
        /// subtype, creating that entry if none exists. It then appends a signature line to the
        /// entry and an audit note to the original item. number, amount and linkId are in/out: zero
        /// or empty values are replaced by generated ones and handed back. Any failure inside the
        /// try is rethrown wrapped, so the method returns true or throws.
        /// </summary>
        public static bool PostEntry(CreditorRegistryDataSet.CreditorRegistryRow item, Guid procedureId, QueryResult.ProcessingOptions options, string documentNumber, string documentDate, byte subtype, ref long number, ref long amount, ref Guid linkId)
        {
            ActiveItemCheck check = new ActiveItemCheck();
            check.Item = item;
            bool result = false;
            // Runs before the try block, so a failure loading the procedure or the debtor
            // propagates as is rather than as the PostEntryError exception.
            string debtorName = DebtorRepository2.GetDebtorName(ProcedureService.LoadByIdentifier(procedureId).Procedures[0].DebtorId, true, (ManagerDataSet)null, false, (IDbTransaction)null);
            string debtorText = string.Format(StringTable.DebtorTextFormat(), StringTable.DebtorTextPrefix(), debtorName);
            try
            {
                CreditorRegistryDataSet entries = new CreditorRegistryDataSet();
                // Fills entries with any existing entry for this procedure, type, subtype and
                // contact; only the first row is used below.
                DataSetLoader2.LinkEntriesByType(procedureId, check.Item.StatusCode, subtype, check.Item.ContactId, entries, false, (IDbTransaction)null);
                int entryCount = entries.CreditorTable.RowCount;
                CreditorRegistryDataSet newData = new CreditorRegistryDataSet();
                CreditorRegistryDataSet.CreditorRow entry;
                if (entryCount > 0)
                {
                    entry = entries.CreditorTable[0];
                    // A preferred entry is renumbered before use: the pre-edit copy in original is
                    // the baseline for SaveEntry, and the reload replaces entry with the stored
                    // values.
                    if (entry.IsPreferred)
                    {
                        CreditorRegistryDataSet original = new CreditorRegistryDataSet();
                        original.CreditorTable.ImportRow(entry);
                        entry.Number = DataSetLoader2.GetNextNumber(entry.RecordId, entry.TypeCode, entry.SubtypeCode, Guid.Empty, (IDbTransaction)null);
                        DataSetLoader2.SaveEntry(entry, original.CreditorTable[0], true, entries);
                        // Clearing before the reload keeps the stale row out, so CreditorTable[0]
                        // is the freshly loaded row.
                        entries.Clear();
                        DataSetLoader2.LinkEntriesByType(procedureId, check.Item.StatusCode, subtype, check.Item.ContactId, entries, false, (IDbTransaction)null);
                        entry = entries.CreditorTable[0];
                    }
                }
                else
                {
                    // No entry exists yet, so one is built in newData; it is saved together with
                    // the new item by SaveAndReturnId below.
                    entry = DataSetLoader2.CreateEntry(newData);
                    entry.Sequence = check.Item.Sequence;
                    // Numbered from the procedure and the item's StatusCode, so a new entry
                    // follows the sequence for its own type and subtype.
                    entry.Number = DataSetLoader2.GetNextNumber(procedureId, check.Item.StatusCode, subtype, Guid.Empty, (IDbTransaction)null);
                    entry.ContactId = check.Item.ContactId;
                    entry.EntryDate = CommonHelpers.ParseDate(documentDate, CommonHelpers.DateMode.Short);
                    entry.TypeCode = check.Item.StatusCode;
                    entry.SubtypeCode = subtype;
                    entry.RecordId = procedureId;
                    newData.CreditorTable.AddRow(entry);
                }
                // Zero means the caller supplied no number, so the next sequence for the entry's
                // type and subtype is fetched and written back through ref.
                if (number == 0L)
                {
                    number = NextSequenceWithType(procedureId, entry.TypeCode, entry.SubtypeCode, Guid.Empty, (IDbTransaction)null);
                }
                if (amount == 0L)
                {
                    // Here a zero amount defaults to the item's own amount, unlike UpdateEntry.
                    amount = check.Item.Amount;
                }
                // A link id is generated only when the item has Column45 set and the caller passed
                // none, so a caller can reuse one linkId across calls by passing it back.
                if (!check.Item.IsColumn45Null() && linkId == Guid.Empty)
                {
                    linkId = Guid.NewGuid();
                }
                // Captured before saving; it feeds the signature message and two of the three
                // audit-note variants below.
                long entryNumber = entry.Number;
                CreditorRegistryDataSet.CreditorRegistryRow newItem = CreateNewItem(newData);
                CopyItemFields(check.Item, newItem);
                newItem.Amount = amount;
                newItem.CreditorId = entry.Id;
                // The copy's Fee2 is the original Fee2 minus the ledger balance as of now; e.g.
                // Fee2 500 with a balance of 120 gives 380.
                newItem.Fee2 = decimal.Subtract(check.Item.Fee2, LedgerRepository.GetBalance(check.Item.Identifier, DateTime.Now, check.Item.ProfileId, true));
                newItem.Count = number;
                newItem.Phone = string.Format(StringTable.NoteFormat(), check.Item.Phone, documentNumber);
                newItem.StartDate2 = CommonHelpers.ParseDate(documentDate, CommonHelpers.DateMode.Short);
                if (linkId != Guid.Empty)
                {
                    newItem.SupplierId = linkId;
                }
                // Equal to number; used only in the audit note when the manager has no default
                // debtor.
                long itemNumber = newItem.Count;
                newData.RegistryTable.AddRow(newItem);
                // Saves newData, which holds the new item and, when no entry existed, the new
                // entry; an existing entry lives in entries and is not saved by this call.
                SaveAndReturnId(newData, StringTable.BlankText(), (IDbTransaction)null);
                entries.Clear();
                // The reload uses the subtype argument, so current is the entry the item was
                // posted to.
                DataSetLoader2.LinkEntriesByType(procedureId, check.Item.StatusCode, subtype, check.Item.ContactId, entries, true, (IDbTransaction)null);
                // The predicate is built once and stored in a static PredicateCache field, so
                // later calls reuse the same delegate.
                Func<CreditorRegistryDataSet.CreditorRow, bool> notDeleted;
                if (PredicateCache.FilterNotDeletedBCache != null)
                {
                    notDeleted = PredicateCache.FilterNotDeletedBCache;
                }
                else
                {
                    notDeleted = new Func<CreditorRegistryDataSet.CreditorRow, bool>(PredicateCache.Instance.IsNotDeletedB);
                    PredicateCache.FilterNotDeletedBCache = notDeleted;
                }
                // First throws when every loaded entry is deleted; the catch block then wraps that
                // as a PostEntryError.
                CreditorRegistryDataSet.CreditorRow current = Enumerable.First(entries.CreditorTable, notDeleted);
                // The manager's default-debtor setting picks the text pair: only a default debtor
                // combined with StatusCode 3 uses texts A and B; every other case uses C and D.
                bool hasDefault = DebtorRepository.HasDefaultDebtor(ProcedureService.LoadByIdentifier(procedureId).Procedures[0].ManagerId, (IDbTransaction)null);
                string message;
                if (hasDefault)
                {
                    // Within each branch, subtype 2 takes the first text of the pair and any other
                    // subtype the second.
                    if (check.Item.StatusCode == 3)
                    {
                        message = string.Format(StringTable.EntryMessageFormat(), new object[] { entryNumber, Interaction.IIf(subtype == 2, StringTable.EntryMessageTextA(), StringTable.EntryMessageTextB()), documentNumber, debtorText });
                    }
                    else
                    {
                        message = string.Format(StringTable.EntryMessageFormat(), new object[] { entryNumber, Interaction.IIf(subtype == 2, StringTable.EntryMessageTextC(), StringTable.EntryMessageTextD()), documentNumber, debtorText });
                    }
                }
                else
                {
                    message = string.Format(StringTable.EntryMessageFormat(), new object[] { entryNumber, Interaction.IIf(subtype == 2, StringTable.EntryMessageTextC(), StringTable.EntryMessageTextD()), documentNumber, debtorText });
                }
                // The message is appended only when the signature does not already contain it, so
                // posting the same document twice leaves a single line.
                if (Information.IsDBNull(current.Signature) || string.IsNullOrEmpty(current.Signature) || !current.Signature.Contains(message))
                {
                    // On a non-empty signature, any earlier removal note for this debtor is
                    // stripped and the message is prefixed with the separator text; an empty
                    // signature takes the message alone.
                    if (!Information.IsDBNull(current.Signature) && !string.IsNullOrEmpty(current.Signature))
                    {
                        if (current.Signature.Contains(string.Concat(StringTable.RemovalPrefix(), debtorText)))
                        {
                            current.Signature = current.Signature.Replace(string.Concat(StringTable.RemovalPrefix(), debtorText), StringTable.BlankText());
                        }
                        message = string.Concat(StringTable.LocalText487(), message);
                    }
                    current.Signature = string.Concat(current.Signature, message);
                }
                // Loads the registry rows owned by current into entries, so the pending checks
                // below run over the items of that entry.
                LoadByOwner(current.Id, entries, (IDbTransaction)null);
                bool hasPending = Enumerable.Any(entries.RegistryTable, new Func<CreditorRegistryDataSet.CreditorRegistryRow, bool>(check.IsPendingCheck));
                bool hasOtherPending = Enumerable.ToList(entries.RegistryTable).Exists(new Predicate<CreditorRegistryDataSet.CreditorRegistryRow>(check.IsOtherPendingCheck));
                // The entry becomes preferred only when Column15 is set, it has at least one item,
                // and neither pending check matches any item; otherwise IsPreferred keeps its
                // loaded value.
                if (!current.IsColumn15Null() && entries.RegistryTable.RowCount > 0 && !hasPending && !hasOtherPending)
                {
                    current.IsPreferred = true;
                }
                ChangeTracker.Track(current, options, false, options);
                // The baseline row passed to SaveEntry is entries.CreditorTable[0], which is
                // current itself whenever the first loaded entry is not deleted.
                DataSetLoader2.SaveEntry(current, entries.CreditorTable[0], false, entries);
                CreditorRegistryDataSet itemData = new CreditorRegistryDataSet();
                // The original item is reloaded from storage, so the audit note is applied to its
                // stored state rather than to the caller's row.
                FillLogged(check.Item.Identifier, itemData, (IDbTransaction)null, (IDbConnection)null);
                CreditorRegistryDataSet.CreditorRegistryRow savedItem = itemData.RegistryTable[0];
                // Carries the CreditorId of the caller's in-memory item onto the reloaded row
                // before it is saved.
                savedItem.CreditorId = check.Item.CreditorId;
                // A non-empty City2 first gets the separator text, so the note starts a new
                // segment; an empty City2 starts with the note itself.
                if (Operators.CompareString(savedItem.City2, string.Empty, false) != 0)
                {
                    savedItem.City2 = string.Concat(savedItem.City2, StringTable.LocalText487());
                }
                RecordHelper.SetRowValue(savedItem, StringTable.CachedString773(), StringTable.StatusValueText(), RecordHelper.AuditKind.Standard);
                if (hasDefault)
                {
                    if (check.Item.StatusCode == 3)
                    {
                        savedItem.City2 = string.Concat(savedItem.City2, string.Format(StringTable.ItemNoteFormat(), new object[] { entryNumber, Interaction.IIf(subtype == 2, StringTable.ItemNoteTextA(), StringTable.ItemNoteTextB()), documentNumber, debtorText }));
                    }
                    else
                    {
                        savedItem.City2 = string.Concat(savedItem.City2, string.Format(StringTable.ItemNoteFormat(), new object[] { entryNumber, Interaction.IIf(subtype == 2, StringTable.ItemNoteTextC(), StringTable.ItemNoteTextD()), documentNumber, debtorText }));
                    }
                }
                else
                {
                    // This branch formats the note with itemNumber, the new item's Count, where
                    // the other two branches use the entry's Number.
                    savedItem.City2 = string.Concat(savedItem.City2, string.Format(StringTable.ItemNoteFormat(), new object[] { itemNumber, Interaction.IIf(subtype == 2, StringTable.ItemNoteTextC(), StringTable.ItemNoteTextD()), documentNumber, debtorText }));
                }
                SaveDemandChanges(savedItem, itemData.RegistryTable[0], false, itemData, (IDbTransaction)null, true);
                RecordRepository2.SetLinkedIds(procedureId, check.Item.Identifier, (IDbTransaction)null);
                // Reached only after SetLinkedIds completes without throwing.
                result = true;
            }
            catch (Exception ex)
            {
                // Records the error with the Visual Basic runtime before rethrowing; the original
                // exception stays as InnerException.
                ProjectData.SetProjectError(ex);
                throw new Exception(StringTable.PostEntryError(), ex);
            }
            return result;
        }

        /// <summary>
        /// Takes item off its current creditor entry and places it on the entry for the given type
        /// and subtype, all inside one ReadCommitted transaction. owner parents the confirmation
        /// dialog that can cancel the whole operation.
        /// </summary>
        public static void DeleteEntry(CreditorRegistryDataSet.CreditorRegistryRow item, byte type, byte subtype, Guid procedureId, IWin32Window owner, ref Guid linkId)
        {
            AmountFilter filter = default(AmountFilter);
            OwnerFilter ownerFilter = default(OwnerFilter);
            // The filter carries item into the AmountEquals predicate used by the queue check
            // further down.
            filter = new AmountFilter(filter);
            filter.Item = item;
            bool isActive = filter.Item.IsActive;
            ClaimRegistryDataAccess registryAccess = null;
            ChildAdapter adapter = null;
            IDbTransaction transaction = null;
            // Both sequence values are read before the transaction starts and without one; they
            // are used only at the end, when an active item gets new previous and next numbers.
            long previousNumber = NextSequenceWithType(procedureId, type, subtype, Guid.Empty, (IDbTransaction)null);
            long nextNumber = NextSequence(procedureId, Guid.Empty, type, (IDbTransaction)null);
            try
            {
                adapter = new ChildAdapter(ref DbConnectionManager.Connection);
                registryAccess = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
                // Each command from both adapters is enlisted in this transaction just before it
                // runs, so rollback covers everything written below.
                transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.DataAdapter.SelectCommand = adapter.SelectByCreditorCommand;
                adapter.DataAdapter.SelectCommand.Transaction = transaction;
                IDbCommand command = adapter.DataAdapter.SelectCommand;
                // Appends the filter suffix to the select text; the number of rows it returns
                // decides which branch runs below.
                command.CommandText = string.Concat(command.CommandText, StringTable.ActiveFilterSuffix());
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.CreditorIdParameter(), RecordHelper.ToDbValue(filter.Item.CreditorId));
                CreditorRegistryDataSet claims = new CreditorRegistryDataSet();
                adapter.DataAdapter.Fill(claims);
                CreditorRegistryDataSet entryData = new CreditorRegistryDataSet();
                DataSetLoader2.LoadDataSetInTransaction(filter.Item.CreditorId, entryData, transaction);
                CreditorRegistryDataSet.CreditorRow entry = entryData.CreditorTable[0];
                CreditorRegistryDataSet linked = new CreditorRegistryDataSet();
                // linked receives any existing entry of the target type and subtype for the same
                // record and contact.
                DataSetLoader2.LinkEntriesByType(entry.RecordId, type, subtype, entry.ContactId, linked, false, transaction);
                // With a single claim on the current entry, the entry itself can be reworked;
                // otherwise the item has to leave it for another entry.
                if (claims.RegistryTable.RowCount == 1)
                {
                    // No target entry exists, so the current entry is retyped in place with the
                    // new type and subtype, after being renumbered when the item is active.
                    if (linked.CreditorTable.RowCount == 0)
                    {
                        if (isActive)
                        {
                            long newNumber = DataSetLoader2.GetNextNumber(procedureId, type, subtype, Guid.Empty, transaction);
                            registryAccess.UpdateDateInAndNumberCommand.Transaction = transaction;
                            DbAdapterHelper.AddValueParameter(registryAccess.UpdateDateInAndNumberCommand, StringTable.NumberParameter(), RecordHelper.ToDbValue(newNumber));
                            DbAdapterHelper.AddValueParameter(registryAccess.UpdateDateInAndNumberCommand, StringTable.StartDateParameter(), RecordHelper.ToDbValue(filter.Item.StartDate2));
                            DbAdapterHelper.AddValueParameter(registryAccess.UpdateDateInAndNumberCommand, StringTable.CreditorIdParameter(), RecordHelper.ToDbValue(filter.Item.CreditorId));
                            registryAccess.UpdateDateInAndNumberCommand.ExecuteNonQuery();
                        }
                        registryAccess.UpdateQueueAndPartCommand.Transaction = transaction;
                        DbAdapterHelper.AddValueParameter(registryAccess.UpdateQueueAndPartCommand, StringTable.TypeParameter(), RecordHelper.ToDbValue(type));
                        DbAdapterHelper.AddValueParameter(registryAccess.UpdateQueueAndPartCommand, StringTable.SubtypeParameter(), RecordHelper.ToDbValue(subtype));
                        DbAdapterHelper.AddValueParameter(registryAccess.UpdateQueueAndPartCommand, StringTable.CreditorIdParameter(), RecordHelper.ToDbValue(filter.Item.CreditorId));
                        registryAccess.UpdateQueueAndPartCommand.ExecuteNonQuery();
                    }
                    else
                    {
                        // A target entry exists, so the item is relinked to it and the old entry,
                        // whose only claim this was, goes through SaveEntriesWithTotals; the two
                        // totals returned by reference are discarded.
                        CreditorRegistryDataSet.CreditorRow linkedEntry = linked.CreditorTable[0];
                        ExecuteEntityLinkUpdate(adapter, transaction, filter.Item.Identifier, linkedEntry.Id);
                        List<CreditorRegistryDataSet.CreditorRow> movedEntries = new List<CreditorRegistryDataSet.CreditorRow>();
                        movedEntries.Add(entry);
                        decimal firstTotal = default(decimal);
                        decimal secondTotal = default(decimal);
                        DataSetLoader2.SaveEntriesWithTotals(movedEntries, false, transaction, false, ref firstTotal, ref secondTotal);
                    }
                }
                else
                {
                    ownerFilter = new OwnerFilter(ownerFilter);
                    adapter.DataAdapter.SelectCommand = adapter.SelectByQueueCommand;
                    adapter.DataAdapter.SelectCommand.Transaction = transaction;
                    command = adapter.DataAdapter.SelectCommand;
                    command.CommandText = string.Concat(command.CommandText, StringTable.QueueFilterSuffix());
                    DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(procedureId));
                    DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.ContactIdParameter(), RecordHelper.ToDbValue(filter.Item.ContactId));
                    DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.TypeParameter(), RecordHelper.ToDbValue(type));
                    DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.SubtypeParameter(), RecordHelper.ToDbValue(subtype));
                    CreditorRegistryDataSet queue = new CreditorRegistryDataSet();
                    adapter.DataAdapter.Fill(queue);
                    // OwnerId stays empty unless item has Column52 set; in that case IsOwnedItem
                    // compares queue rows against item's RegistryId.
                    ownerFilter.OwnerId = Guid.Empty;
                    bool hasSameAmount = Enumerable.Any(queue.RegistryTable, new Func<CreditorRegistryDataSet.CreditorRegistryRow, bool>(filter.AmountEquals));
                    if (!filter.Item.IsColumn52Null())
                    {
                        ownerFilter.OwnerId = filter.Item.RegistryId;
                    }
                    bool hasOwned = Enumerable.Any(queue.RegistryTable, new Func<CreditorRegistryDataSet.CreditorRegistryRow, bool>(ownerFilter.IsOwnedItem));
                    string queueText = string.Empty;
                    // A queue label is added only for types 3 and 10 with subtype 1, 2 or 4; every
                    // other combination leaves it empty in the warning.
                    if (type == 3 || type == 10)
                    {
                        switch (subtype)
                        {
                            case 1:
                                queueText = StringTable.QueueTextFirst();
                                break;
                            case 2:
                                queueText = StringTable.QueueTextSecond();
                                break;
                            case 4:
                                queueText = StringTable.QueueTextFourth();
                                break;
                        }
                    }
                    string warning = string.Empty;
                    // When both checks match, the duplicate-amount warning is shown in preference
                    // to the linked one.
                    if (hasSameAmount)
                    {
                        warning = StringTable.DuplicateWarningFormat();
                    }
                    else if (hasOwned)
                    {
                        warning = StringTable.LinkedWarningFormat();
                    }
                    // A matching amount or an owned match prompts the user, and answering No
                    // rolls back.
                    if ((hasSameAmount || hasOwned) && !MessageDisplay.ConfirmYesNo(owner, string.Concat(string.Format(warning, new object[] { filter.Item.CreditorCode, filter.Item.Fee2, type, queueText }), string.Format(StringTable.ConfirmSuffixFormat(), Interaction.IIf(isActive, StringTable.ConfirmActiveText(), StringTable.ConfirmInactiveText())))))
                    {
                        // Only selects have run in this branch so far; the rollback ends the open
                        // transaction before the early return, which skips the commit.
                        transaction.Rollback();
                        return;
                    }
                    // Without a target entry, a new chain is built from the active rows of the
                    // item's registry, and the item is relinked to the OwnerId of each row that
                    // chain added.
                    if (linked.CreditorTable.RowCount == 0)
                    {
                        CreditorRegistryDataSet registry = new CreditorRegistryDataSet();
                        registryAccess.DataAdapter.SelectCommand = registryAccess.SelectAllByRegistryCommand;
                        registryAccess.DataAdapter.SelectCommand.Transaction = transaction;
                        DbAdapterHelper.AddValueParameter(registryAccess.DataAdapter.SelectCommand, StringTable.CreditorIdParameter(), RecordHelper.ToDbValue(filter.Item.CreditorId));
                        registryAccess.DataAdapter.Fill(registry);
                        CreditorRegistryDataSet chain = new CreditorRegistryDataSet();
                        ((AdapterBase)registryAccess).InsertCommand.Transaction = transaction;
                        registryAccess.UpdateIsRootCommand.Transaction = transaction;
                        registryAccess.UpdatePrevCommand.Transaction = transaction;
                        // links starts as null for every active row, so no mapping carries over
                        // between InsertChainLinks calls.
                        foreach (CreditorRegistryDataSet.CreditorRow registryEntry in registry.CreditorTable.Select(StringTable.ActiveRowsFilter()))
                        {
                            Dictionary<Guid, Guid> links = null;
                            ProcedureService.InsertChainLinks(registryAccess, registry, chain, registryEntry, registryEntry.RecordId, default(Guid), transaction, type, subtype, ref links);
                        }
                        foreach (CreditorRegistryDataSet.CreditorRow addedEntry in chain.CreditorTable.Select(StringTable.AddedRowsFilter()))
                        {
                            ExecuteEntityLinkUpdate(adapter, transaction, filter.Item.Identifier, addedEntry.OwnerId);
                        }
                    }
                    else
                    {
                        CreditorRegistryDataSet.CreditorRow linkedEntry = linked.CreditorTable[0];
                        ExecuteEntityLinkUpdate(adapter, transaction, filter.Item.Identifier, linkedEntry.Id);
                    }
                }
                // Active items receive the previous and next numbers read at the start, after the
                // relinking above.
                if (isActive)
                {
                    adapter.UpdatePrevNextCommand.Transaction = transaction;
                    DbAdapterHelper.AddValueParameter(adapter.UpdatePrevNextCommand, StringTable.PreviousNumberParameter(), RecordHelper.ToDbValue(previousNumber));
                    DbAdapterHelper.AddValueParameter(adapter.UpdatePrevNextCommand, StringTable.NextNumberParameter(), RecordHelper.ToDbValue(nextNumber));
                    DbAdapterHelper.AddValueParameter(adapter.UpdatePrevNextCommand, StringTable.IdParameter(), RecordHelper.ToDbValue(filter.Item.Identifier));
                    adapter.UpdatePrevNextCommand.ExecuteNonQuery();
                }
                // Reached by every branch except the cancelled confirmation, which has already
                // returned.
                transaction.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                // transaction is still null if the failure came while creating the adapters or
                // beginning the transaction, so there is nothing to roll back.
                if (transaction != null)
                {
                    transaction.Rollback();
                }
                throw new DataAccessException(StringTable.DeleteEntryError(), ex);
            }
        }

        /// <summary>
        /// Writes date and note onto the stored copy of item, then adds a new active, exempt
        /// registry item to the entry of the given type and subtype for the same record and
        /// contact, building that entry when none matches. number, amount and linkId are in/out as
        /// in PostEntry, and the new row is returned.
        /// </summary>
        public static CreditorRegistryDataSet.CreditorRegistryRow UpdateEntry(CreditorRegistryDataSet.CreditorRegistryRow item, byte type, byte subtype, DateTime date, string note, ref long number, ref long amount, ref Guid linkId)
        {
            IDbTransaction transaction = null;
            try
            {
                LinkedRecordFilter filter = new LinkedRecordFilter();
                ChildAdapter adapter = new ChildAdapter(ref DbConnectionManager.Connection);
                transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.DataAdapter.UpdateCommand.Transaction = transaction;
                CreditorRegistryDataSet entryData = new CreditorRegistryDataSet();
                DataSetLoader2.LoadDataSetInTransaction(item.CreditorId, entryData, transaction);
                // filter holds the item's current entry, so IsSameLinkedRecord can look for a
                // matching entry of the new kind.
                filter.Item = entryData.CreditorTable[0];
                CreditorRegistryDataSet itemData = new CreditorRegistryDataSet();
                FillLogged(item.Identifier, itemData, transaction, (IDbConnection)null);
                CreditorRegistryDataSet.CreditorRegistryRow savedItem = itemData.RegistryTable[0];
                savedItem.Created = date;
                savedItem.Notes = note;
                // Sends only modified rows; Created and Notes were just set on savedItem.
                adapter.DataAdapter.Update(itemData.GetChanges(DataRowState.Modified));
                CreditorRegistryDataSet newData = new CreditorRegistryDataSet();
                if (number == 0L)
                {
                    number = NextSequenceWithType(filter.Item.RecordId, type, subtype, Guid.Empty, transaction);
                }
                if (amount == 0L)
                {
                    // A zero amount is filled from the next sequence for the record and type, not
                    // from item.Amount as in PostEntry.
                    amount = NextSequence(filter.Item.RecordId, Guid.Empty, type, transaction);
                }
                if (!item.IsColumn45Null() && linkId == Guid.Empty)
                {
                    linkId = Guid.NewGuid();
                }
                CreditorRegistryDataSet.CreditorRegistryRow newItem = CreateNewItem(newData);
                newItem.Amount = amount;
                newItem.Count = number;
                newItem.Fee2 = item.Balance2;
                newItem.Address = item.Address;
                newItem.StartDate2 = date;
                newItem.Phone = note;
                newItem.IsExempt = true;
                newItem.IsActive = true;
                // SupplierId is set whenever Column45 is present, whether linkId was generated
                // above or passed in by the caller.
                if (!item.IsColumn45Null())
                {
                    newItem.SupplierId = linkId;
                }
                newData.RegistryTable.AddRow(newItem);
                CreditorRegistryDataSet sameKind = new CreditorRegistryDataSet();
                DataSetLoader2.LoadEntriesByKind(filter.Item.RecordId, sameKind, type, subtype, false, ExportFormat.Excel, transaction, false, (QueryBuilder)null, true);
                // The first entry of the new kind that matches the old entry's linked record is
                // reused; with no match, a new entry is built in newData.
                CreditorRegistryDataSet.CreditorRow match = Enumerable.FirstOrDefault(sameKind.CreditorTable, new Func<CreditorRegistryDataSet.CreditorRow, bool>(filter.IsSameLinkedRecord));
                if (match != null)
                {
                    newItem.CreditorId = match.Id;
                }
                else
                {
                    CreditorRegistryDataSet.CreditorRow newEntry = DataSetLoader2.CreateEntry(newData);
                    // Sequence counts entries of this type for the contact, while Number runs per
                    // type and subtype.
                    newEntry.Sequence = DataSetLoader2.GetNextCountByType(filter.Item.RecordId, filter.Item.ContactId, type, transaction);
                    newEntry.Number = DataSetLoader2.GetNextNumber(filter.Item.RecordId, type, subtype, Guid.Empty, transaction);
                    newEntry.EntryDate = date;
                    newEntry.ContactId = filter.Item.ContactId;
                    newEntry.TypeCode = type;
                    newEntry.SubtypeCode = subtype;
                    newEntry.RecordId = filter.Item.RecordId;
                    newData.CreditorTable.AddRow(newEntry);
                }
                // Saves the new item and any new entry inside the transaction begun above.
                SaveAndReturnId(newData, StringTable.BlankText(), transaction);
                return newItem;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                if (transaction != null)
                {
                    transaction.Rollback();
                }
                throw new DataAccessException(StringTable.UpdateEntryError(), ex);
            }
        }

        /// <summary>
        /// Moves the first registry row in data to the subtype-0 entry of the given type, for the
        /// procedure and for the contact of data's first creditor row, creating that entry when
        /// none exists. Both tables must hold at least one row; an empty one throws inside the try
        /// and surfaces as DeleteRowError.
        /// </summary>
        public static void DeleteRow(CreditorRegistryDataSet data, byte type, Guid procedureId)
        {
            IDbTransaction transaction = null;
            try
            {
                ChildAdapter adapter = new ChildAdapter(ref DbConnectionManager.Connection);
                transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.DataAdapter.UpdateCommand.Transaction = transaction;
                CreditorRegistryDataSet.CreditorRegistryRow original = data.RegistryTable[0];
                Guid contactId = data.CreditorTable[0].ContactId;
                CreditorRegistryDataSet target = new CreditorRegistryDataSet();
                // ImportRow copies the row with its values and state into target, so targetItem
                // can be edited while original stays the baseline passed to SaveDemandChanges.
                target.RegistryTable.ImportRow(original);
                CreditorRegistryDataSet.CreditorRegistryRow targetItem = target.RegistryTable[0];
                DataSetLoader2.LinkEntriesByType(procedureId, type, (byte)0, contactId, target, false, transaction);
                if (target.CreditorTable.RowCount > 0)
                {
                    targetItem.CreditorId = target.CreditorTable[0].Id;
                }
                else
                {
                    CreditorRegistryDataSet.CreditorRow entry = DataSetLoader2.CreateEntry(target);
                    targetItem.CreditorId = entry.Id;
                    entry.RecordId = procedureId;
                    entry.TypeCode = type;
                    entry.SubtypeCode = 0;
                    entry.Sequence = DataSetLoader2.GetNextCountByType(procedureId, contactId, type, transaction);
                    entry.Number = DataSetLoader2.GetNextNumber(procedureId, type, (byte)0, Guid.Empty, transaction);
                    entry.ContactId = contactId;
                    // EntryDate is taken from StartDate2 only when original has a Title; otherwise
                    // it is left as CreateEntry made it.
                    if (!original.IsTitleNull())
                    {
                        entry.EntryDate = original.StartDate2;
                    }
                    target.CreditorTable.AddRow(entry);
                }
                SaveDemandChanges(targetItem, original, false, target, transaction, true);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                if (transaction != null)
                {
                    transaction.Rollback();
                }
                throw new DataAccessException(StringTable.DeleteRowError(), ex);
            }
        }

        /// <summary>
        /// Reports whether item's entry for its StatusCode counts as posted: true when the first
        /// loaded entry has Value4 null, false when there is no entry or Value4 is set.
        /// </summary>
        public static bool IsEntryPosted(CreditorRegistryDataSet.CreditorRegistryRow item, Guid procedureId)
        {
            byte type = item.StatusCode;
            // Priority 1 maps to subtype 2 and any other priority to subtype 1; e.g. Priority 3
            // checks subtype 1.
            byte subtype = Conversions.ToByte(Interaction.IIf(item.Priority == 1, 2, 1));
            CreditorRegistryDataSet entries = new CreditorRegistryDataSet();
            DataSetLoader2.LinkEntriesByType(procedureId, type, subtype, item.ContactId, entries, true, (IDbTransaction)null);
            bool posted;
            if (entries.CreditorTable.RowCount > 0)
            {
                posted = entries.CreditorTable[0].IsValue4Null();
            }
            else
            {
                posted = false;
            }
            return posted;
        }

        /// <summary>
        /// Copies the active creditor rows of data, together with their version chains, through
        /// CopyRows. For each copy it then rebuilds the registry items, contact rows and address
        /// rows under the caller's transaction. data is extended in place with rows loaded from
        /// storage, so it grows while the method runs.
        /// </summary>
        public static void PropagateChanges(CreditorRegistryDataSet data, IDbTransaction transaction)
        {
            ClaimRegistryDataAccess registryAccess = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
            ((AdapterBase)registryAccess).InsertCommand.Transaction = transaction;
            registryAccess.UpdateIsRootCommand.Transaction = transaction;
            registryAccess.UpdatePrevCommand.Transaction = transaction;
            // These id lists live for the whole call and are passed to the sync helpers for every
            // copy and child, so whatever one iteration records stays visible to later ones.
            List<Guid> addressIds = new List<Guid>();
            List<Guid> contactIds = new List<Guid>();
            List<Guid> entityIds = new List<Guid>();
            CreditorRegistryDataSet copies = new CreditorRegistryDataSet();
            CreditorRegistryDataSet activeRows = new CreditorRegistryDataSet();
            // Assigning ItemArray copies values only, so the rows in activeRows are new rows
            // independent of data's own rows and their states.
            foreach (CreditorRegistryDataSet.CreditorRow row in data.CreditorTable.Select(StringTable.ActiveRowsFilter()))
            {
                CreditorRegistryDataSet.CreditorRow copy = activeRows.CreditorTable.NewCreditorRow();
                copy.ItemArray = row.ItemArray;
                activeRows.CreditorTable.AddRow(copy);
            }
            CopyRows(registryAccess, data, copies, activeRows);
            foreach (CreditorRegistryDataSet.CreditorRow copyRow in copies.CreditorTable)
            {
                CreditorRegistryDataSet children = new CreditorRegistryDataSet();
                ChildAdapter adapter = new ChildAdapter(ref DbConnectionManager.Connection);
                ((AdapterBase)adapter).InsertCommand.Transaction = transaction;
                adapter.UpdateChainCommand.Transaction = transaction;
                adapter.UpdateParentCommand.Transaction = transaction;
                CreditorRegistryDataSet existing = new CreditorRegistryDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectByCreditorCommand;
                adapter.DataAdapter.SelectCommand.Transaction = transaction;
                // Existing registry items are selected by the copy's GroupId, not its Id.
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.CreditorIdParameter(), RecordHelper.ToDbValue(copyRow.GroupId));
                adapter.DataAdapter.Fill(existing);
                EnumerableRowCollection<CreditorRegistryDataSet.CreditorRegistryRow> items = data.RegistryTable.Cast<CreditorRegistryDataSet.CreditorRegistryRow>();
                Func<CreditorRegistryDataSet.CreditorRegistryRow, Guid> selectKey;
                if (PredicateCache.SelectKeyCache != null)
                {
                    selectKey = PredicateCache.SelectKeyCache;
                }
                else
                {
                    selectKey = new Func<CreditorRegistryDataSet.CreditorRegistryRow, Guid>(PredicateCache.Instance.GetKey);
                    PredicateCache.SelectKeyCache = selectKey;
                }
                // Rebuilt on each iteration because rows imported in earlier iterations are now
                // part of data.RegistryTable.
                List<Guid> knownIds = Enumerable.ToList(items.Select(selectKey));
                foreach (CreditorRegistryDataSet.CreditorRegistryRow existingItem in existing.RegistryTable)
                {
                    // Rows already present in data are skipped, so an item is imported at most
                    // once across all copies.
                    if (!knownIds.Contains(existingItem.Identifier))
                    {
                        data.RegistryTable.ImportRow(existingItem);
                    }
                }
                // Only items whose CreditorId equals this copy's Id are synced, taken in the sort
                // order supplied by the string table.
                foreach (CreditorRegistryDataSet.CreditorRegistryRow registryItem in data.RegistryTable.Select(StringTable.RegistryRowsFilter(), StringTable.RegistrySortOrder()))
                {
                    if (registryItem.CreditorId == copyRow.Id)
                    {
                        SyncEntityTree(adapter, data, children, registryItem, copyRow.Id, entityIds);
                    }
                }
                CreditorRegistryDataSet related = new CreditorRegistryDataSet();
                foreach (CreditorRegistryDataSet.CreditorRegistryRow child in children.RegistryTable)
                {
                    ItemCommandSet itemCommands = new ItemCommandSet(ref DbConnectionManager.Connection);
                    // Updates the creditor claim id using the child's BranchId and OwnerId2,
                    // inside the caller's transaction.
                    itemCommands.GetUpdateCreditorClaimIdCommand().Transaction = transaction;
                    DbAdapterHelper.AddValueParameter(itemCommands.GetUpdateCreditorClaimIdCommand(), StringTable.ClaimIdParameter(), child.BranchId);
                    DbAdapterHelper.AddValueParameter(itemCommands.GetUpdateCreditorClaimIdCommand(), StringTable.ManProcIdParameter(), child.OwnerId2);
                    itemCommands.GetUpdateCreditorClaimIdCommand().ExecuteNonQuery();
                    HistoryStore history = new HistoryStore(ref DbConnectionManager.Connection);
                    ((AdapterBase)history).InsertCommand.Transaction = transaction;
                    history.SelectPayments.Transaction = transaction;
                    history.SelectTransferAccount.Transaction = transaction;
                    history.DataAdapter.SelectCommand = history.InsertHistory;
                    history.DataAdapter.SelectCommand.Transaction = transaction;
                    DbAdapterHelper.AddValueParameter(history.DataAdapter.SelectCommand, StringTable.IdParameter(), RecordHelper.ToDbValue(child.OwnerId2));
                    // DateTime.MaxValue.Date passes the latest representable calendar date as the
                    // date parameter.
                    DbAdapterHelper.AddValueParameter(history.DataAdapter.SelectCommand, StringTable.DateParameter(), RecordHelper.ToDbValue(DateTime.MaxValue.Date));
                    // History rows are filled into data itself, so CreditorTable2 accumulates
                    // across children; the AltId check below limits the sync to this child's rows.
                    history.DataAdapter.Fill(data);
                    foreach (CreditorRegistryDataSet.CreditorRow2 contact in data.CreditorTable2.Select(StringTable.ContactRowsFilter()))
                    {
                        if (contact.AltId == child.Identifier)
                        {
                            SyncContactTree(history, data, related, contact, child.BranchId, contactIds);
                        }
                    }
                    AddressAdapterSet addresses = new AddressAdapterSet(ref DbConnectionManager.Connection);
                    ((AdapterBase)addresses).InsertCommand.Transaction = transaction;
                    addresses.InsertAddressCommand.Transaction = transaction;
                    addresses.UpdateAddressCommand.Transaction = transaction;
                    addresses.DataAdapter.SelectCommand = addresses.SelectByOwnerCommand;
                    addresses.DataAdapter.SelectCommand.Transaction = transaction;
                    DbAdapterHelper.AddValueParameter(addresses.DataAdapter.SelectCommand, StringTable.IdParameter(), RecordHelper.ToDbValue(child.OwnerId2));
                    // Address rows likewise accumulate in data.AccountTable; the RefKey check
                    // limits the sync to this child's addresses.
                    addresses.DataAdapter.Fill(data);
                    foreach (CreditorRegistryDataSet.CreditorAccountRow address in data.AccountTable.Select(StringTable.AddressRowsFilter()))
                    {
                        if (address.RefKey == child.Identifier)
                        {
                            SyncAddressTree(addresses, data, related, address, child.BranchId, addressIds);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Copies each row of rows into target with Value16 cleared, then follows its chain. While
        /// the last source row reached has Value16 set, the first source row accepted by
        /// IsSameVersion is copied as well, with ParentId set to that row's Id. E.g. A (Value16
        /// set) leads to B (set) and then C (null): target gains copies of A, B and C, and the walk
        /// stops at C.
        /// </summary>
        public static void CopyRows(ClaimRegistryDataAccess registryAccess, CreditorRegistryDataSet source, CreditorRegistryDataSet target, CreditorRegistryDataSet rows)
        {
            CopyState state = default(CopyState);
            foreach (CreditorRegistryDataSet.CreditorRow row in rows.CreditorTable)
            {
                // A fresh CopyState for each row, seeded from the previous one, so IsSameVersion
                // works on this row's chain.
                state = new CopyState(state);
                CreditorRegistryDataSet.CreditorRow copy = DataSetLoader2.CreateEntry(target);
                copy.ItemArray = row.ItemArray;
                if (!copy.IsValue16Null())
                {
                    copy.SetValue16Null();
                }
                target.CreditorTable.AddRow(copy);
                state.Item = row;
                // Tests the source row, not the copy whose Value16 was cleared; a lookup that
                // finds no match also ends the walk.
                while (state.Item != null && !state.Item.IsValue16Null())
                {
                    state.Item = Enumerable.ElementAtOrDefault(TypedTableBaseExtensions.Where(source.CreditorTable, new Func<CreditorRegistryDataSet.CreditorRow, bool>(state.IsSameVersion)), 0);
                    if (state.Item != null)
                    {
                        copy = DataSetLoader2.CreateEntry(target);
                        copy.ItemArray = state.Item.ItemArray;
                        copy.OwnerId = state.Item.OwnerId;
                        copy.GroupId = state.Item.GroupId;
                        copy.ParentId = state.Item.Id;
                        copy.RecordId = state.Item.RecordId;
                        if (!copy.IsValue16Null())
                        {
                            copy.SetValue16Null();
                        }
                        target.CreditorTable.AddRow(copy);
                    }
                }
                // Runs once per outer row; by default the adapter accepts the rows it has written,
                // so each call sends only the rows added in this pass.
                registryAccess.DataAdapter.Update(target);
            }
        }
    }
}
