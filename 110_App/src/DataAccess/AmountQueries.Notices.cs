/*
 * Links creditor-registry items to creditor entries of a given type and subtype. It can also write
 * an item's sequence, amount and supplier fields, or create a new notice item that appends text to
 * the source entry and the stored registry row, and it provides small single-command reads,
 * counts, flag updates and deletes. The three processing methods share one pattern. Each opens a
 * ReadCommitted transaction on the shared connection and may delete existing link rows. It then
 * loads the filtered registry rows and the creditor, and looks for an entry of the target type.
 * Depending on what it finds, it runs the queue update, links the item to that entry, or copies
 * the creditor's chain and links to each copy, committing or rolling back as one unit.
 * CreateNoticeRecord derives its numbers through AreCodesCompatible and MapStatusToCode and
 * finishes by calling SyncDemandFlags.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using GARTARO.EFRSB.DB.DAO;
using GARTARO.EFRSB.DB.Datasets;
using AmaCore;
using App.Data;
using App.Data2;
using App.Data4;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataSync;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace DataAccess
{
	public partial class AmountQueries
	{
		/// <summary>
		/// Links a registry item to creditor entries of type 1, subtype 1, all inside one
		/// ReadCommitted transaction; on failure it rolls back and rethrows wrapped in
		/// DataAccessException. The outcome depends on whether the filtered select finds exactly
		/// one registry row and whether an entry of that type already exists for the creditor.
		/// </summary>
		public static void ProcessNoticeFirst(CreditorRegistryDataSet.CreditorRegistryRow item)
		{
			IDbTransaction transaction = null;
			try
			{
				ChildAdapter adapter = new ChildAdapter(ref DbConnectionManager.Connection);
				ClaimRegistryDataAccess registryAccess = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
				transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				// Existing link rows of the item are removed first only for status 3 or 10 with
				// priority 1; other items keep their current links.
				if (item.StatusCode == 3 || item.StatusCode == 10)
				{
					if (item.Priority == 1)
					{
						DataGateway.DeleteLinkRows(item.Identifier, transaction);
					}
				}
				// The filter clause is appended to the select of this freshly created adapter,
				// then the creditor id parameter is added before the fill.
				adapter.DataAdapter.SelectCommand = adapter.SelectBaseCommand;
				adapter.DataAdapter.SelectCommand.Transaction = transaction;
				adapter.DataAdapter.SelectCommand.CommandText += StringTable.RegistryFilterClause();
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.CreditorIdParameter(), RecordHelper.ToDbValue(item.CreditorId));
				CreditorRegistryDataSet registryData = new CreditorRegistryDataSet();
				adapter.DataAdapter.Fill(registryData);
				CreditorRegistryDataSet creditorData = new CreditorRegistryDataSet();
				DataSetLoader2.LoadDataSetInTransaction(item.CreditorId, creditorData, transaction);
				// Indexing row 0 assumes the creditor was loaded; an empty result throws here and
				// the catch rolls back.
				CreditorRegistryDataSet.CreditorRow creditor = creditorData.Creditors[0];
				CreditorRegistryDataSet linkedData = new CreditorRegistryDataSet();
				// linkedData receives existing entries of type 1, subtype 1 under the creditor's
				// record and contact; its count picks the branch below.
				DataSetLoader2.LinkEntriesByType(creditor.RecordId, 1, 1, creditor.ContactId, linkedData, false, transaction);
				// Exactly one registry row: with no entry yet, the queue command runs with type 1,
				// subtype 1 and the creditor id. With an entry, the item is pointed at it and the
				// creditor row is saved through SaveEntriesWithTotals, whose two ref totals start
				// at zero and are not read afterwards.
				if (registryData.Registries.Count == 1)
				{
					if (linkedData.Creditors.Count == 0)
					{
						registryAccess.UpdateQueueAndPartCommand.Transaction = transaction;
						DbAdapterHelper.AddValueParameter(registryAccess.UpdateQueueAndPartCommand, StringTable.TypeParameter(), RecordHelper.ToDbValue(1));
						DbAdapterHelper.AddValueParameter(registryAccess.UpdateQueueAndPartCommand, StringTable.SubtypeParameter(), RecordHelper.ToDbValue(1));
						DbAdapterHelper.AddValueParameter(registryAccess.UpdateQueueAndPartCommand, StringTable.CreditorIdParameter(), RecordHelper.ToDbValue(item.CreditorId));
						registryAccess.UpdateQueueAndPartCommand.ExecuteNonQuery();
					}
					else
					{
						CreditorRegistryDataSet.CreditorRow linked = linkedData.Creditors[0];
						ExecuteEntityLinkUpdate(adapter, transaction, item.Identifier, linked.EntryId);
						List<CreditorRegistryDataSet.CreditorRow> entries = new List<CreditorRegistryDataSet.CreditorRow>();
						entries.Add(creditor);
						decimal firstTotal = 0m;
						decimal secondTotal = 0m;
						DataSetLoader2.SaveEntriesWithTotals(entries, linked.IsActive, transaction, false, ref firstTotal, ref secondTotal);
					}
				}
				else if (linkedData.Creditors.Count == 0)
				{
					// Zero or several registry rows and no entry: the whole chain for the creditor
					// is loaded, and each root row is copied as type 1, subtype 1 into
					// insertedData. The item is then linked, by OwnerId, to every copied row that
					// matches the linked-row filter.
					CreditorRegistryDataSet chainData = new CreditorRegistryDataSet();
					registryAccess.DataAdapter.SelectCommand = registryAccess.SelectAllByRegistryCommand;
					registryAccess.DataAdapter.SelectCommand.Transaction = transaction;
					DbAdapterHelper.AddValueParameter(registryAccess.DataAdapter.SelectCommand, StringTable.CreditorIdParameter(), RecordHelper.ToDbValue(item.CreditorId));
					registryAccess.DataAdapter.Fill(chainData);
					CreditorRegistryDataSet insertedData = new CreditorRegistryDataSet();
					CreditorRegistryDataSet.CreditorRow row = null;
					((AdapterBase)registryAccess).InsertCommand.Transaction = transaction;
					// Every command the chain copy may run is enlisted in the transaction before
					// InsertChainLinks uses it, so the copies commit or roll back with the rest.
					registryAccess.UpdateIsRootCommand.Transaction = transaction;
					registryAccess.UpdatePrevCommand.Transaction = transaction;
					DataRow[] roots = chainData.Creditors.Select(StringTable.RootRowFilter());
					for (int i = 0; i < roots.Length; i++)
					{
						row = (CreditorRegistryDataSet.CreditorRow)roots[i];
						// A fresh null map is passed for each root, so link mappings filled during
						// one root's copy are not carried into the next.
						Dictionary<Guid, Guid> links = null;
						ProcedureService.InsertChainLinks(registryAccess, chainData, insertedData, row, row.RecordId, Guid.Empty, transaction, 1, 1, ref links);
					}
					DataRow[] linkedRows = insertedData.Creditors.Select(StringTable.LinkedRowFilter());
					for (int i = 0; i < linkedRows.Length; i++)
					{
						row = (CreditorRegistryDataSet.CreditorRow)linkedRows[i];
						ExecuteEntityLinkUpdate(adapter, transaction, item.Identifier, row.OwnerId);
					}
				}
				else
				{
					// Several registry rows but an entry already exists: only the link update
					// runs, without the totals save done in the single-row case.
					CreditorRegistryDataSet.CreditorRow linked = linkedData.Creditors[0];
					ExecuteEntityLinkUpdate(adapter, transaction, item.Identifier, linked.EntryId);
				}
				transaction.Commit();
			}
			catch (Exception ex)
			{
				transaction.Rollback();
				throw new DataAccessException(StringTable.ProcessNoticeFirstError(), ex);
			}
		}

		/// <summary>
		/// Same flow as ProcessNoticeFirst but for type 2, subtype 1, with the registry select
		/// narrowed by two appended clauses instead of one and a different wrapped error message.
		/// </summary>
		public static void ProcessNoticeSecond(CreditorRegistryDataSet.CreditorRegistryRow item)
		{
			IDbTransaction transaction = null;
			try
			{
				ChildAdapter adapter = new ChildAdapter(ref DbConnectionManager.Connection);
				ClaimRegistryDataAccess registryAccess = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
				transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				if (item.StatusCode == 3 || item.StatusCode == 10)
				{
					if (item.Priority == 1)
					{
						DataGateway.DeleteLinkRows(item.Identifier, transaction);
					}
				}
				adapter.DataAdapter.SelectCommand = adapter.SelectBaseCommand;
				adapter.DataAdapter.SelectCommand.Transaction = transaction;
				adapter.DataAdapter.SelectCommand.CommandText += StringTable.CreditorFilterClause();
				adapter.DataAdapter.SelectCommand.CommandText += StringTable.ExtraFilterClause();
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.CreditorIdParameter(), RecordHelper.ToDbValue(item.CreditorId));
				CreditorRegistryDataSet registryData = new CreditorRegistryDataSet();
				adapter.DataAdapter.Fill(registryData);
				CreditorRegistryDataSet creditorData = new CreditorRegistryDataSet();
				DataSetLoader2.LoadDataSetInTransaction(item.CreditorId, creditorData, transaction);
				CreditorRegistryDataSet.CreditorRow creditor = creditorData.Creditors[0];
				CreditorRegistryDataSet linkedData = new CreditorRegistryDataSet();
				// Entries are searched as type 2 here; the queue update and chain copy below use
				// the same type 2 and subtype 1.
				DataSetLoader2.LinkEntriesByType(creditor.RecordId, 2, 1, creditor.ContactId, linkedData, false, transaction);
				if (registryData.Registries.Count == 1)
				{
					if (linkedData.Creditors.Count == 0)
					{
						registryAccess.UpdateQueueAndPartCommand.Transaction = transaction;
						DbAdapterHelper.AddValueParameter(registryAccess.UpdateQueueAndPartCommand, StringTable.TypeParameter(), RecordHelper.ToDbValue(2));
						DbAdapterHelper.AddValueParameter(registryAccess.UpdateQueueAndPartCommand, StringTable.SubtypeParameter(), RecordHelper.ToDbValue(1));
						DbAdapterHelper.AddValueParameter(registryAccess.UpdateQueueAndPartCommand, StringTable.CreditorIdParameter(), RecordHelper.ToDbValue(item.CreditorId));
						registryAccess.UpdateQueueAndPartCommand.ExecuteNonQuery();
					}
					else
					{
						CreditorRegistryDataSet.CreditorRow linked = linkedData.Creditors[0];
						ExecuteEntityLinkUpdate(adapter, transaction, item.Identifier, linked.EntryId);
						List<CreditorRegistryDataSet.CreditorRow> entries = new List<CreditorRegistryDataSet.CreditorRow>();
						entries.Add(creditor);
						decimal firstTotal = 0m;
						decimal secondTotal = 0m;
						DataSetLoader2.SaveEntriesWithTotals(entries, linked.IsActive, transaction, false, ref firstTotal, ref secondTotal);
					}
				}
				else if (linkedData.Creditors.Count == 0)
				{
					// Chain copy as in ProcessNoticeFirst, but the copied rows carry type 2.
					CreditorRegistryDataSet chainData = new CreditorRegistryDataSet();
					registryAccess.DataAdapter.SelectCommand = registryAccess.SelectAllByRegistryCommand;
					registryAccess.DataAdapter.SelectCommand.Transaction = transaction;
					DbAdapterHelper.AddValueParameter(registryAccess.DataAdapter.SelectCommand, StringTable.CreditorIdParameter(), RecordHelper.ToDbValue(item.CreditorId));
					registryAccess.DataAdapter.Fill(chainData);
					CreditorRegistryDataSet insertedData = new CreditorRegistryDataSet();
					CreditorRegistryDataSet.CreditorRow row = null;
					((AdapterBase)registryAccess).InsertCommand.Transaction = transaction;
					registryAccess.UpdateIsRootCommand.Transaction = transaction;
					registryAccess.UpdatePrevCommand.Transaction = transaction;
					DataRow[] roots = chainData.Creditors.Select(StringTable.RootRowFilter());
					for (int i = 0; i < roots.Length; i++)
					{
						row = (CreditorRegistryDataSet.CreditorRow)roots[i];
						Dictionary<Guid, Guid> links = null;
						ProcedureService.InsertChainLinks(registryAccess, chainData, insertedData, row, row.RecordId, Guid.Empty, transaction, 2, 1, ref links);
					}
					DataRow[] linkedRows = insertedData.Creditors.Select(StringTable.LinkedRowFilter());
					for (int i = 0; i < linkedRows.Length; i++)
					{
						row = (CreditorRegistryDataSet.CreditorRow)linkedRows[i];
						ExecuteEntityLinkUpdate(adapter, transaction, item.Identifier, row.OwnerId);
					}
				}
				else
				{
					CreditorRegistryDataSet.CreditorRow linked = linkedData.Creditors[0];
					ExecuteEntityLinkUpdate(adapter, transaction, item.Identifier, linked.EntryId);
				}
				transaction.Commit();
			}
			catch (Exception ex)
			{
				transaction.Rollback();
				throw new DataAccessException(StringTable.ProcessNoticeSecondError(), ex);
			}
		}

		/// <summary>
		/// Generalised form of the notice processing for any type and subtype that also writes the
		/// stored item's sequence, amount and supplier id. sequence and supplierId are in-out: a
		/// zero sequence or an empty supplier is filled and handed back, so a caller can reuse them
		/// across calls. It returns true after commit; any failure rolls back and throws, so false
		/// is never returned.
		/// </summary>
		public static bool SaveItemState(CreditorRegistryDataSet.CreditorRegistryRow item, Guid procedureId, byte typeCode, byte subtypeCode, ref long sequence, ref long amount, ref Guid supplierId)
		{
			bool result = false;
			ChildAdapter adapter = null;
			ClaimRegistryDataAccess registryAccess = null;
			IDbTransaction transaction = null;
			try
			{
				adapter = new ChildAdapter(ref DbConnectionManager.Connection);
				registryAccess = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
				transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				if (item.StatusCode == 3 || item.StatusCode == 10)
				{
					if (item.Priority == 1)
					{
						// Link rows are kept when the target is type 3 or 10 with subtype 1, and
						// deleted otherwise. For example, type 10 with subtype 1 keeps them, while
						// type 10 with subtype 2 deletes them.
						if (typeCode != 3 && typeCode != 10 || subtypeCode != 1)
						{
							DataGateway.DeleteLinkRows(item.Identifier, transaction);
						}
					}
				}
				adapter.DataAdapter.SelectCommand = adapter.SelectBaseCommand;
				adapter.DataAdapter.SelectCommand.Transaction = transaction;
				adapter.DataAdapter.SelectCommand.CommandText += StringTable.CreditorFilterClause();
				adapter.DataAdapter.SelectCommand.CommandText += StringTable.ExtraFilterClause();
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.CreditorIdParameter(), RecordHelper.ToDbValue(item.CreditorId));
				CreditorRegistryDataSet registryData = new CreditorRegistryDataSet();
				adapter.DataAdapter.Fill(registryData);
				CreditorRegistryDataSet creditorData = new CreditorRegistryDataSet();
				DataSetLoader2.LoadDataSetInTransaction(item.CreditorId, creditorData, transaction);
				CreditorRegistryDataSet.CreditorRow creditor = creditorData.Creditors[0];
				CreditorRegistryDataSet linkedData = new CreditorRegistryDataSet();
				DataSetLoader2.LinkEntriesByType(creditor.RecordId, typeCode, subtypeCode, creditor.ContactId, linkedData, false, transaction);
				CreditorRegistryDataSet itemData = new CreditorRegistryDataSet();
				// The item's own stored row is reloaded inside the transaction; if none is found
				// the field updates are skipped, but linking below still runs.
				FillLogged(item.Identifier, itemData, transaction, null);
				if (itemData.Registries.Count > 0)
				{
					CreditorRegistryDataSet.CreditorRegistryRow stored = itemData.Registries[0];
					if (sequence == 0L)
					{
						// A new number is requested only when the caller passed 0; it goes back
						// through the ref parameter and into Count.
						sequence = NextSequenceWithType(procedureId, typeCode, subtypeCode, Guid.Empty, transaction);
					}
					// The amount ref value is only tested, never assigned: when it is 0 and the
					// category column is set, the item's own Amount is copied to the stored row.
					if (amount == 0L && !item.IsCategoryNull())
					{
						stored.Amount = item.Amount;
					}
					// A supplier id is generated only when column 45 has a value and none was
					// passed in; two calls sharing one variable therefore get the same id.
					if (!item.IsColumn45Null() && supplierId == Guid.Empty)
					{
						supplierId = Guid.NewGuid();
					}
					stored.Count = sequence;
					if (supplierId != Guid.Empty)
					{
						stored.SupplierId = supplierId;
					}
					// Update sends the changed stored row through the adapter's update command,
					// which is enlisted in the transaction first.
					adapter.DataAdapter.UpdateCommand.Transaction = transaction;
					adapter.DataAdapter.Update(itemData);
				}
				// The branches are nested the other way round from ProcessNoticeFirst. With no
				// entry, one registry row runs the queue update and any other count copies the
				// chain. An existing entry is always linked, with totals saved only when exactly
				// one registry row was found.
				if (linkedData.Creditors.Count == 0)
				{
					if (registryData.Registries.Count == 1)
					{
						registryAccess.UpdateQueueAndPartCommand.Transaction = transaction;
						DbAdapterHelper.AddValueParameter(registryAccess.UpdateQueueAndPartCommand, StringTable.TypeParameter(), RecordHelper.ToDbValue(typeCode));
						DbAdapterHelper.AddValueParameter(registryAccess.UpdateQueueAndPartCommand, StringTable.SubtypeParameter(), RecordHelper.ToDbValue(subtypeCode));
						DbAdapterHelper.AddValueParameter(registryAccess.UpdateQueueAndPartCommand, StringTable.CreditorIdParameter(), RecordHelper.ToDbValue(item.CreditorId));
						registryAccess.UpdateQueueAndPartCommand.ExecuteNonQuery();
					}
					else
					{
						CreditorRegistryDataSet chainData = new CreditorRegistryDataSet();
						registryAccess.DataAdapter.SelectCommand = registryAccess.SelectAllByRegistryCommand;
						registryAccess.DataAdapter.SelectCommand.Transaction = transaction;
						DbAdapterHelper.AddValueParameter(registryAccess.DataAdapter.SelectCommand, StringTable.CreditorIdParameter(), RecordHelper.ToDbValue(item.CreditorId));
						registryAccess.DataAdapter.Fill(chainData);
						CreditorRegistryDataSet insertedData = new CreditorRegistryDataSet();
						CreditorRegistryDataSet.CreditorRow row = null;
						((AdapterBase)registryAccess).InsertCommand.Transaction = transaction;
						registryAccess.UpdateIsRootCommand.Transaction = transaction;
						registryAccess.UpdatePrevCommand.Transaction = transaction;
						DataRow[] roots = chainData.Creditors.Select(StringTable.RootRowFilter());
						for (int i = 0; i < roots.Length; i++)
						{
							row = (CreditorRegistryDataSet.CreditorRow)roots[i];
							Dictionary<Guid, Guid> links = null;
							ProcedureService.InsertChainLinks(registryAccess, chainData, insertedData, row, row.RecordId, Guid.Empty, transaction, typeCode, subtypeCode, ref links);
						}
						DataRow[] linkedRows = insertedData.Creditors.Select(StringTable.LinkedRowFilter());
						for (int i = 0; i < linkedRows.Length; i++)
						{
							row = (CreditorRegistryDataSet.CreditorRow)linkedRows[i];
							ExecuteEntityLinkUpdate(adapter, transaction, item.Identifier, row.OwnerId);
						}
					}
				}
				else
				{
					CreditorRegistryDataSet.CreditorRow linked = linkedData.Creditors[0];
					ExecuteEntityLinkUpdate(adapter, transaction, item.Identifier, linked.EntryId);
					if (registryData.Registries.Count == 1)
					{
						List<CreditorRegistryDataSet.CreditorRow> entries = new List<CreditorRegistryDataSet.CreditorRow>();
						entries.Add(creditor);
						decimal firstTotal = 0m;
						decimal secondTotal = 0m;
						DataSetLoader2.SaveEntriesWithTotals(entries, linked.IsActive, transaction, false, ref firstTotal, ref secondTotal);
					}
				}
				// Success is reported only after the commit.
				transaction.Commit();
				result = true;
			}
			catch (Exception ex)
			{
				transaction.Rollback();
				throw new DataAccessException(StringTable.SaveItemStateError(), ex);
			}
			return result;
		}

		/// <summary>
		/// Creates a new notice item of the given type and subtype from an existing item, appends
		/// formatted text to the source entry and the item's registry row, then syncs demands. It
		/// opens no transaction of its own: null is passed to every call that takes one, and errors
		/// are wrapped in a plain Exception.
		/// </summary>
		public static bool CreateNoticeRecord(CreditorRegistryDataSet.CreditorRegistryRow item, Guid procedureId, Guid userId, string text, string dateText, byte typeCode, byte subtypeCode, ref long sequence, ref long noticeNumber, ref Guid supplierId)
		{
			bool result = false;
			// The manager name is loaded before the try, so a failure here escapes unwrapped; the
			// name becomes part of the signature appended to both texts.
			string managerName = DebtorRepository2.GetManagerName(ProcedureService.LoadByIdentifier(procedureId).Procedures[0].ManagerId, true, null, false, null);
			string signature = string.Format(StringTable.RecordLabelFormat(), StringTable.RecordLabelPrefix(), managerName);
			try
			{
				CreditorRegistryDataSet entryData = new CreditorRegistryDataSet();
				DataSetLoader2.LinkEntriesByType(procedureId, typeCode, subtypeCode, item.ContactId, entryData, false, null);
				CreditorRegistryDataSet newData = new CreditorRegistryDataSet();
				CreditorRegistryDataSet.CreditorRow entry;
				// An existing entry of the target type for the item's contact is reused; otherwise
				// a new one is built in newData and saved together with the notice.
				if (entryData.Creditors.Count > 0)
				{
					entry = entryData.Creditors[0];
				}
				else
				{
					entry = DataSetLoader2.CreateEntry(newData);
					// The new entry's number starts as the item's sequence. If the item's status
					// and the target type fall in different groups, it becomes the count of that
					// type for the contact, or, when that count is zero, the count for the type
					// across the procedure. For example, status 3 with type 10 keeps the sequence,
					// and status 3 with type 41 uses the counts. The checked casts throw above
					// int.MaxValue.
					int position = checked((int)item.Sequence);
					if (!AreCodesCompatible(item.StatusCode, typeCode))
					{
						position = checked((int)DataSetLoader2.GetCountByType(procedureId, item.ContactId, typeCode, null));
						if (position == 0)
						{
							position = checked((int)DataSetLoader2.GetCountByTypeCode(procedureId, typeCode, null));
						}
					}
					entry.Number = position;
					entry.ContactId = item.ContactId;
					entry.StartDate = item.StartDate2;
					entry.SequenceNumber = DataSetLoader2.GetNextNumber(procedureId, typeCode, subtypeCode, Guid.Empty, null);
					entry.TypeCode = typeCode;
					entry.SubtypeCode = subtypeCode;
					entry.RecordId = procedureId;
					newData.Creditors.AddCreditorRow(entry);
				}
				// As in SaveItemState, a zero sequence, a zero notice number and an empty supplier
				// id are filled here and returned to the caller; the sequence uses the entry's own
				// codes.
				if (sequence == 0L)
				{
					sequence = NextSequenceWithType(procedureId, entry.TypeCode, entry.SubtypeCode, Guid.Empty, null);
				}
				if (noticeNumber == 0L)
				{
					noticeNumber = NextSequence(procedureId, Guid.Empty, typeCode, null);
				}
				if (!item.IsColumn45Null() && supplierId == Guid.Empty)
				{
					supplierId = Guid.NewGuid();
				}
				// The notice copies the item's fields, then overrides Amount with the notice
				// number and points at the entry. Fee2 is reduced by the item's current ledger
				// balance, for example 1000 minus 300 gives 700, and the text is added to Phone.
				CreditorRegistryDataSet.CreditorRegistryRow notice = CreateNewItem(newData);
				CopyItemFields(item, notice);
				notice.Amount = noticeNumber;
				notice.CreditorId = entry.EntryId;
				notice.Fee2 = decimal.Subtract(item.Fee2, LedgerRepository.GetBalance(item.Identifier, DateTime.Now, item.ProfileId, true));
				notice.Count = sequence;
				notice.Phone = string.Format(StringTable.NoticeTextFormat(), item.Phone, text);
				notice.StartDate2 = CommonHelpers.ParseDate(dateText, CommonHelpers.DateMode.Short);
				if (supplierId != Guid.Empty)
				{
					notice.SupplierId = supplierId;
				}
				newData.Registries.AddCreditorRegistryRow(notice);
				// newData holds the notice and, when one was created, the new entry, so both are
				// saved in one call.
				SaveAndReturnId(newData, StringTable.NoticeSaveKey(), null);
				// The entry's sequence number is captured before entryData is cleared and refilled
				// with a different entry.
				long entrySequence = entry.SequenceNumber;
				entryData.Clear();
				// entryData now holds the entry matching the item's own status and priority; index
				// 0 assumes one is found, otherwise the call fails into the catch.
				DataSetLoader2.LinkEntriesByType(procedureId, item.StatusCode, item.Priority, item.ContactId, entryData, true, null);
				CreditorRegistryDataSet.CreditorRow sourceEntry = entryData.Creditors[0];
				// The fixed separator is added only when text already exists, so a first notice
				// starts without one.
				if (!Information.IsDBNull(sourceEntry.NoticeText) && !string.IsNullOrEmpty(sourceEntry.NoticeText))
				{
					sourceEntry.NoticeText += StringTable.LocalText487();
				}
				Guid debtorId = ProcedureService.LoadByIdentifier(procedureId).Procedures[0].DebtorId;
				bool hasDefaultDebtor = DebtorRepository.HasDefaultDebtor(debtorId, null);
				// statusCode comes from MapStatusToCode; for example, type 3 with subtype 1 and a
				// default debtor gives 20. Unmapped combinations throw ArgumentException, which is
				// caught and wrapped below.
				int statusCode = Conversions.ToInteger(MapStatusToCode(typeCode, subtypeCode, hasDefaultDebtor));
				// Type 50, types 41 to 44 and all other types each use their own format, all with
				// the same four arguments.
				if (typeCode == 50)
				{
					sourceEntry.NoticeText += string.Format(StringTable.DetailNoticeFormatSpecial(), entrySequence, statusCode, text, signature);
				}
				else if (typeCode >= 41 && typeCode <= 44)
				{
					sourceEntry.NoticeText += string.Format(StringTable.DetailNoticeFormatRange(), entrySequence, statusCode, text, signature);
				}
				else
				{
					sourceEntry.NoticeText += string.Format(StringTable.DetailNoticeFormatDefault(), entrySequence, statusCode, text, signature);
				}
				ChangeTracker.MarkChanged(sourceEntry, userId, false, userId);
				DataSetLoader2.SaveEntry(sourceEntry, entryData.Creditors[0], false, entryData);
				CreditorRegistryDataSet registryData = new CreditorRegistryDataSet();
				FillLogged(item.Identifier, registryData, null, null);
				CreditorRegistryDataSet.CreditorRegistryRow registry = registryData.Registries[0];
				registry.CreditorId = item.CreditorId;
				if (!Information.IsDBNull(registry.City2) && !string.IsNullOrEmpty(registry.City2))
				{
					registry.City2 += StringTable.LocalText487();
				}
				// The registry text shows the code one higher than the entry text, so the 20 above
				// becomes 21 here.
				statusCode = checked(statusCode + 1);
				registry.DueDate = CommonHelpers.ParseDate(dateText, CommonHelpers.DateMode.Short);
				if (typeCode == 50)
				{
					registry.City2 += string.Format(StringTable.RegistryNoticeFormatSpecial(), notice.Count, statusCode, text, registry.DueDate.ToShortDateString(), signature);
				}
				else if (typeCode >= 41 && typeCode <= 44)
				{
					registry.City2 += string.Format(StringTable.RegistryNoticeFormatRange(), notice.Count, statusCode, text, registry.DueDate.ToShortDateString(), signature);
				}
				else
				{
					registry.City2 += string.Format(StringTable.RegistryNoticeFormatDefault(), notice.Count, statusCode, text, registry.DueDate.ToShortDateString(), signature);
				}
				RecordHelper.SetRowValue(registry, StringTable.CachedString773(), StringTable.ChangeMarkerText(), RecordHelper.AuditKind.Default);
				SaveDemandChanges(registry, registryData.Registries[0], false, registryData, null, true);
				// Demands are synced last, after both texts are saved, with the original item as
				// source and the new notice as target.
				SyncDemandFlags(procedureId, debtorId, item, notice);
				result = true;
			}
			catch (Exception ex)
			{
				throw new Exception(StringTable.CreateNoticeRecordError(), ex);
			}
			return result;
		}

		/// <summary>
		/// If the source item already has demand rows of item type 6 for the procedure, they are
		/// copied to the target and nothing is created. Otherwise four demands are created: one
		/// with each flag value for the source and for the target.
		/// </summary>
		public static void SyncDemandFlags(Guid procedureId, Guid debtorId, CreditorRegistryDataSet.CreditorRegistryRow source, CreditorRegistryDataSet.CreditorRegistryRow target)
		{
			EfrsbDemandDS demands = new EfrsbDemandDAO(DbConnectionManager.Connection).DoSelectCommandByManProcIditemIdAndItemType(procedureId, source.Identifier, (short)6, null, null);
			if (demands.EfrsbDemand.Any())
			{
				EfrsbDemandService.CopyDemandsForItem(demands, target.Identifier);
				return;
			}
			EfrsbDemandService.CreateDemand(procedureId, debtorId, source, false);
			EfrsbDemandService.CreateDemand(procedureId, debtorId, source, true);
			EfrsbDemandService.CreateDemand(procedureId, debtorId, target, false);
			EfrsbDemandService.CreateDemand(procedureId, debtorId, target, true);
		}

		/// <summary>
		/// Treats two codes as matching when they are equal, both in 1 to 10, or both in 41 to 44.
		/// For example, (3, 10) and (42, 44) are true, while (10, 41) is false.
		/// </summary>
		public static bool AreCodesCompatible(byte first, byte second)
		{
			if (first == second)
			{
				return true;
			}
			bool bothBasic = first >= 1 && first <= 10 && second >= 1 && second <= 10;
			bool bothRange = first >= 41 && first <= 44 && second >= 41 && second <= 44;
			bool bothSpecial = first == 50 && second == 50;
			return bothBasic || bothRange || bothSpecial;
		}

		/// <summary>
		/// Maps a type and subtype to a code, returned boxed so callers convert it. Types 1 and 41
		/// give 1 and types 2 and 42 give 4 whatever the subtype; the other types accept only
		/// subtypes 1, 2 and 4. Any other subtype, such as 3, or an unlisted type falls out of the
		/// switch and throws ArgumentException.
		/// </summary>
		public static object MapStatusToCode(int typeCode, int subtypeCode, bool hasDefaultDebtor)
		{
			switch (typeCode)
			{
				case 1:
					return 1;
				case 2:
					return 4;
				// Type 3 depends on hasDefaultDebtor: with it the codes equal type 44's (20, 24,
				// 29), and without it they equal types 10 and 43 (7, 11, 17).
				case 3:
					if (hasDefaultDebtor)
					{
						switch (subtypeCode)
						{
							case 1:
								return 20;
							case 2:
								return 24;
							case 4:
								return 29;
						}
						break;
					}
					switch (subtypeCode)
					{
						case 1:
							return 7;
						case 2:
							return 11;
						case 4:
							return 17;
					}
					break;
				case 10:
					switch (subtypeCode)
					{
						case 1:
							return 7;
						case 2:
							return 11;
						case 4:
							return 17;
					}
					break;
				case 41:
					return 1;
				case 42:
					return 4;
				case 43:
					switch (subtypeCode)
					{
						case 1:
							return 7;
						case 2:
							return 11;
						case 4:
							return 17;
					}
					break;
				case 44:
					switch (subtypeCode)
					{
						case 1:
							return 20;
						case 2:
							return 24;
						case 4:
							return 29;
					}
					break;
				// Type 50 has its own codes: 1, 5 and 10.
				case 50:
					switch (subtypeCode)
					{
						case 1:
							return 1;
						case 2:
							return 5;
						case 4:
							return 10;
					}
					break;
			}
			throw new ArgumentException(StringTable.UnknownStatusError());
		}

		/// <summary>
		/// Reads one scalar text for an id. It opens and commits its own transaction only when none
		/// is passed, and never commits a caller's. Any error rolls back whichever transaction is
		/// in use, a caller's included, and returns an empty string instead of throwing.
		/// </summary>
		public static string GetRecordText(Guid id, IDbTransaction transaction = null)
		{
			ChildAdapter adapter = new ChildAdapter(ref DbConnectionManager.Connection);
			if (transaction == null)
			{
				adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
			}
			else
			{
				adapter.Transaction = transaction;
			}
			string text;
			try
			{
				adapter.SelectTextCommand.Transaction = adapter.Transaction;
				DbAdapterHelper.AddValueParameter(adapter.SelectTextCommand, StringTable.IdParameter(), RecordHelper.ToDbValue(id));
				object value = adapter.SelectTextCommand.ExecuteScalar();
				if (transaction == null)
				{
					adapter.Transaction.Commit();
				}
				// Convert.ToString turns a null or DBNull result into an empty string, so a
				// missing value and an error look the same to the caller.
				text = Convert.ToString(value);
			}
			catch (Exception)
			{
				adapter.Transaction.Rollback();
				text = string.Empty;
			}
			return text;
		}

		/// <summary>
		/// Fills a new dataset using the secondary command plus an id filter; the transaction,
		/// possibly null, is assigned as given, and errors are wrapped in DataAccessException.
		/// </summary>
		public static CreditorRegistryDataSet LoadRecordsById(Guid id, IDbTransaction transaction = null)
		{
			try
			{
				ChildAdapter adapter = new ChildAdapter(ref DbConnectionManager.Connection);
				IDbCommand command = adapter.SecondaryCommand;
				command.CommandText = command.CommandText + StringTable.IdFilterClause();
				DbAdapterHelper.AddParameter(command, StringTable.RecordIdParameter(), id, DbType.Guid);
				command.Transaction = transaction;
				adapter.DataAdapter.SelectCommand = command;
				CreditorRegistryDataSet data = new CreditorRegistryDataSet();
				adapter.DataAdapter.Fill(data);
				return data;
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.LoadRecordsError(), ex);
			}
		}

		/// <summary>
		/// Runs the count command for the id; Conversions.ToInteger turns a null scalar into 0. The
		/// using block disposes the command, and errors are logged and rethrown wrapped.
		/// </summary>
		public static int CountRecords(Guid id)
		{
			try
			{
				using (IDbCommand command = new ChildAdapter(ref DbConnectionManager.Connection).CountCommand)
				{
					DbAdapterHelper.AddParameter(command, StringTable.IdParameter(), id, DbType.Guid);
					return Conversions.ToInteger(command.ExecuteScalar());
				}
			}
			catch (Exception ex)
			{
				log.Error(StringTable.CountRecordsError(), ex);
				throw new DataAccessException(StringTable.CountRecordsError(), ex);
			}
		}

		/// <summary>
		/// Returns true when the exists command yields any non-null scalar for both ids; a DBNull
		/// value counts as found, and no row counts as not found.
		/// </summary>
		public static bool RecordExists(Guid id, Guid secondId)
		{
			try
			{
				using (IDbCommand command = new ChildAdapter(ref DbConnectionManager.Connection).ExistsCommand)
				{
					DbAdapterHelper.AddParameter(command, StringTable.IdParameter(), id, DbType.Guid);
					DbAdapterHelper.AddParameter(command, StringTable.SecondIdParameter(), secondId, DbType.Guid);
					return command.ExecuteScalar() != null;
				}
			}
			catch (Exception ex)
			{
				log.Error(StringTable.RecordExistsError(), ex);
				throw new DataAccessException(StringTable.RecordExistsError(), ex);
			}
		}

		/// <summary>
		/// Sets the active flag for the id; the command joins the transaction only when one is
		/// given, otherwise it runs on the connection alone.
		/// </summary>
		public static void SetActiveFlag(Guid id, bool isActive, IDbTransaction transaction = null)
		{
			try
			{
				using (IDbCommand command = new ChildAdapter(ref DbConnectionManager.Connection).SetActiveCommand)
				{
					if (transaction != null)
					{
						command.Transaction = transaction;
					}
					DbAdapterHelper.AddParameter(command, StringTable.ActiveParameter(), isActive, DbType.Boolean);
					DbAdapterHelper.AddParameter(command, StringTable.LocalText649(), id, DbType.Guid);
					command.ExecuteNonQuery();
				}
			}
			catch (Exception ex)
			{
				log.Error(StringTable.RecordExistsError(), ex);
				throw new DataAccessException(StringTable.RecordExistsError(), ex);
			}
		}

		/// <summary>
		/// Deletes by id with the same optional-transaction rule as SetActiveFlag; errors are
		/// logged and rethrown wrapped.
		/// </summary>
		public static void DeleteRecord(Guid id, IDbTransaction transaction = null)
		{
			try
			{
				using (IDbCommand command = new ChildAdapter(ref DbConnectionManager.Connection).DeleteByIdCommand)
				{
					if (transaction != null)
					{
						command.Transaction = transaction;
					}
					DbAdapterHelper.AddParameter(command, StringTable.DeleteIdParameter(), id, DbType.Guid);
					command.ExecuteNonQuery();
				}
			}
			catch (Exception ex)
			{
				log.Error(StringTable.DeleteRecordError(), ex);
				throw new DataAccessException(StringTable.DeleteRecordError(), ex);
			}
		}
	}
}
