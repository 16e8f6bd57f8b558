/*
 * Copies a procedure's registry records into a target procedure inside one caller-supplied
 * transaction, giving each copied record a new Guid. The Copy* methods load source rows through
 * adapters whose commands are bound to that transaction. They then either run RegistryAdapter move
 * commands or pass the rows to CopyTreeMapping. CopyTreeMapping rebuilds linked creditor chains
 * with InsertChainLinks. For each copied chain it then rebuilds node, leaf and account chains with
 * InsertNodeChain, InsertLeafChain and InsertItemChain, each writing a head row whose link key is
 * its own id, followed by rows linked to their predecessor and to the head. Optional merge sets
 * and returned dictionaries carry old-to-new ids back to callers, and CopyMortgageesWithClaims
 * uses such a registry to point item claim ids and mortgagee JSON at the copied claims.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using App.Data;
using App.Data2;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using Microsoft.VisualBasic.CompilerServices;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty;

namespace DataSync {
	public partial class ProcedureService {
		/// <summary>
		/// For each root of the source procedure, runs MoveBuildingCommand with a new root id, then
		/// loads that root's claim registry rows and copies their chains with CopyTreeMapping. The
		/// id map that CopyTreeMapping returns is discarded. When mergedSet is given it accumulates
		/// the copied nodes of every root, and each CopyTreeMapping call reassigns SupplierId
		/// across everything gathered so far.
		/// </summary>
		private static void CopyRootAndChains(Guid sourceProcedureId, Guid targetProcedureId, RegistryAdapter registryAdapter, IDbTransaction transaction, CreditorRegistryDataSet mergedSet = null) {
			RootTableAdapter rootAdapter = new RootTableAdapter(ref DbConnectionManager.Connection);
			RootDataSet roots = new RootDataSet();
			rootAdapter.DataAdapter.SelectCommand = rootAdapter.SelectCommand;
			rootAdapter.DataAdapter.SelectCommand.Transaction = transaction;
			// The source procedure id is bound under the LocalText649 name, the same name the
			// claim, debt, group and property queries below use for it.
			DbAdapterHelper.AddValueParameter(rootAdapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(sourceProcedureId)));
			rootAdapter.DataAdapter.Fill(roots);
			foreach (RootDataSet.RootRow root in roots.Roots) {
				Guid oldRootId = root.Id;
				// newRootId is both the moved root's new id and the deliveryId for every chain
				// copied under that root.
				Guid newRootId = Guid.NewGuid();
				registryAdapter.MoveBuildingCommand.Transaction = transaction;
				// The same command object is reused for every root, so parameters are cleared
				// first; otherwise each pass would add another set with the same names.
				registryAdapter.MoveBuildingCommand.Parameters.Clear();
				DbAdapterHelper.AddValueParameter(registryAdapter.MoveBuildingCommand, StringTable.NewRootIdParam(), newRootId);
				DbAdapterHelper.AddValueParameter(registryAdapter.MoveBuildingCommand, StringTable.NewProcedureIdParam(), targetProcedureId);
				DbAdapterHelper.AddValueParameter(registryAdapter.MoveBuildingCommand, StringTable.OldRootIdParam(), oldRootId);
				registryAdapter.MoveBuildingCommand.ExecuteNonQuery();
				// A fresh data set per root keeps rows of earlier roots out of CopyTreeMapping,
				// which also clears the set it is given.
				CreditorRegistryDataSet registry = new CreditorRegistryDataSet();
				ClaimRegistryDataAccess claimAdapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
				claimAdapter.DataAdapter.SelectCommand = claimAdapter.SelectBuildingsByIdBuildingCommand;
				claimAdapter.DataAdapter.SelectCommand.Transaction = transaction;
				DbAdapterHelper.AddValueParameter(claimAdapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(sourceProcedureId)));
				DbAdapterHelper.AddValueParameter(claimAdapter.DataAdapter.SelectCommand, StringTable.BuildingIdParam(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(oldRootId)));
				claimAdapter.DataAdapter.Fill(registry);
				CopyTreeMapping(registry, sourceProcedureId, targetProcedureId, transaction, newRootId, mergedSet);
			}
		}

		/// <summary>
		/// Moves four kinds of source records into the target procedure in this order: debtors,
		/// items of the system groups, custom groups with their items, and debtor properties. Each
		/// source row gets a new Guid, which is passed to the matching RegistryAdapter move command
		/// along with the target procedure and the old id. When mergedItems is given, it receives
		/// the system-group item rows, which carry SourceId and NewId, and the group rows as
		/// loaded.
		/// </summary>
		private static void CopyBranchesAndUnits(Guid sourceProcedureId, Guid targetProcedureId, RegistryAdapter registryAdapter, IDbTransaction transaction, DebtAccount mergedItems = null) {
			ItemQueryAdapter groupAdapter = new ItemQueryAdapter(ref DbConnectionManager.Connection);
			DebtDataAccess debtAdapter = new DebtDataAccess(ref DbConnectionManager.Connection);
			DebtorsDataSet debts = new DebtorsDataSet();
			debtAdapter.DataAdapter.SelectCommand = debtAdapter.SecondaryCommand;
			debtAdapter.DataAdapter.SelectCommand.Transaction = transaction;
			DbAdapterHelper.AddValueParameter(debtAdapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(sourceProcedureId)));
			debtAdapter.DataAdapter.Fill(debts);
			// Debtors are moved one at a time with a fresh id; the new debtor ids are not kept
			// anywhere.
			foreach (DebtorsDataSet.DebtorsRow debt in debts.Debtors) {
				Guid newDebtId = Guid.NewGuid();
				Guid oldDebtId;
				oldDebtId = debt.RecordId;
				registryAdapter.MoveDebtsCommand.Transaction = transaction;
				registryAdapter.MoveDebtsCommand.Parameters.Clear();
				DbAdapterHelper.AddValueParameter(registryAdapter.MoveDebtsCommand, StringTable.NewRecordIdParam(), newDebtId);
				DbAdapterHelper.AddValueParameter(registryAdapter.MoveDebtsCommand, StringTable.NewProcedureIdParam(), targetProcedureId);
				DbAdapterHelper.AddValueParameter(registryAdapter.MoveDebtsCommand, StringTable.OldRecordIdParam(), oldDebtId);
				registryAdapter.MoveDebtsCommand.ExecuteNonQuery();
			}
			ItemCommandSet itemAdapter = new ItemCommandSet(ref DbConnectionManager.Connection);
			DebtAccount items = new DebtAccount();
			itemAdapter.DataAdapter.SelectCommand = itemAdapter.GetSelectBySystemGroupCommand();
			itemAdapter.DataAdapter.SelectCommand.Transaction = transaction;
			DbAdapterHelper.AddValueParameter(itemAdapter.DataAdapter.SelectCommand, StringTable.ItemProcedureIdParam(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(sourceProcedureId)));
			itemAdapter.DataAdapter.Fill(items);
			foreach (DebtAccount.ItemListRow item in items.ItemList) {
				// NewId and SourceId are stored on the row rather than in locals, so the old/new
				// pair survives into mergedItems at the end.
				item.NewId = Guid.NewGuid();
				item.SourceId = item.Id;
				registryAdapter.MoveItemsCommand.Transaction = transaction;
				registryAdapter.MoveItemsCommand.Parameters.Clear();
				DbAdapterHelper.AddValueParameter(registryAdapter.MoveItemsCommand, StringTable.NewItemIdParam(), item.NewId);
				DbAdapterHelper.AddValueParameter(registryAdapter.MoveItemsCommand, StringTable.NewProcedureIdParam(), targetProcedureId);
				DbAdapterHelper.AddValueParameter(registryAdapter.MoveItemsCommand, StringTable.OldItemIdParam(), item.SourceId);
				registryAdapter.MoveItemsCommand.ExecuteNonQuery();
			}
			ItemGroup groups = new ItemGroup();
			groupAdapter.DataAdapter.SelectCommand = groupAdapter.SecondaryCommand;
			groupAdapter.DataAdapter.SelectCommand.Transaction = transaction;
			DbAdapterHelper.AddValueParameter(groupAdapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(sourceProcedureId)));
			DbAdapterHelper.AddValueParameter(groupAdapter.DataAdapter.SelectCommand, StringTable.GroupProcedureIdParam(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(sourceProcedureId)));
			groupAdapter.DataAdapter.Fill(groups);
			// Only rows passing CustomGroupFilter are moved here; the other group rows are loaded
			// but not moved, though they still reach mergedItems.
			DataRow[] customGroups = groups.Groups.Select(StringTable.CustomGroupFilter());
			for (int i = 0; i < customGroups.Length; i = checked(i + 1)) {
				Guid oldGroupId = ((ItemGroup.AssetCategoryRow)customGroups[i]).Id;
				registryAdapter.MoveCustomGroupCommand.Transaction = transaction;
				registryAdapter.MoveCustomGroupCommand.Parameters.Clear();
				// Each custom group gets one new id, which is also passed to every item of that
				// group below so the copied items point at the copied group.
				Guid newGroupId = Guid.NewGuid();
				DbAdapterHelper.AddValueParameter(registryAdapter.MoveCustomGroupCommand, StringTable.NewGroupIdParam(), newGroupId);
				DbAdapterHelper.AddValueParameter(registryAdapter.MoveCustomGroupCommand, StringTable.NewProcedureIdParam(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(targetProcedureId)));
				DbAdapterHelper.AddValueParameter(registryAdapter.MoveCustomGroupCommand, StringTable.OldGroupIdParam(), oldGroupId);
				registryAdapter.MoveCustomGroupCommand.ExecuteNonQuery();
				object groupItems = new DebtAccount();
				// A new ItemCommandSet per group loads the old group's items, filtered by source
				// procedure and old group id.
				itemAdapter = new ItemCommandSet(ref DbConnectionManager.Connection);
				itemAdapter.DataAdapter.SelectCommand = itemAdapter.InsertCommand;
				itemAdapter.DataAdapter.SelectCommand.Transaction = transaction;
				DbAdapterHelper.AddValueParameter(itemAdapter.DataAdapter.SelectCommand, StringTable.LocalText649(), sourceProcedureId);
				DbAdapterHelper.AddValueParameter(itemAdapter.DataAdapter.SelectCommand, StringTable.GroupIdParam(), oldGroupId);
				itemAdapter.DataAdapter.Fill((DataSet) groupItems);
				// The items table is reached by late binding, fetching the member named by
				// ItemsTableName from the filled data set; each element is then cast to
				// ItemListRow.
				IEnumerator enumerator = ((IEnumerable) NewLateBinding.LateGet(groupItems, null, StringTable.ItemsTableName(), new object[0], null, null, null)).GetEnumerator();
				{
					while (enumerator.MoveNext()) {
						DebtAccount.ItemListRow groupItem = (DebtAccount.ItemListRow) enumerator.Current;
						// Unlike the system-group items above, these new ids are not written back
						// to the row, so they do not reach mergedItems.
						Guid newItemId = Guid.NewGuid();
						Guid oldItemId = groupItem.Id;
						registryAdapter.MoveCustomItemsCommand.Transaction = transaction;
						registryAdapter.MoveCustomItemsCommand.Parameters.Clear();
						DbAdapterHelper.AddValueParameter(registryAdapter.MoveCustomItemsCommand, StringTable.NewItemIdParam(), newItemId);
						DbAdapterHelper.AddValueParameter(registryAdapter.MoveCustomItemsCommand, StringTable.NewProcedureIdParam(), targetProcedureId);
						DbAdapterHelper.AddValueParameter(registryAdapter.MoveCustomItemsCommand, StringTable.NewGroupIdParam(), newGroupId);
						DbAdapterHelper.AddValueParameter(registryAdapter.MoveCustomItemsCommand, StringTable.OldItemIdParam(), oldItemId);
						DbAdapterHelper.AddValueParameter(registryAdapter.MoveCustomItemsCommand, StringTable.OldGroupIdParam(), oldGroupId);
						registryAdapter.MoveCustomItemsCommand.ExecuteNonQuery();
					}
				}
			}
			// Properties are loaded only after all group moves have run, and each is moved under a
			// new record id.
			ReportCommands propertyAdapter = new ReportCommands(ref DbConnectionManager.Connection);
			OwnerDataSet properties = new OwnerDataSet();
			propertyAdapter.DataAdapter.SelectCommand = propertyAdapter.SecondaryCommand;
			propertyAdapter.DataAdapter.SelectCommand.Transaction = transaction;
			DbAdapterHelper.AddValueParameter(propertyAdapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(sourceProcedureId)));
			propertyAdapter.DataAdapter.Fill(properties);
			foreach (OwnerDataSet.DebtorPropertyRow property in properties.Properties) {
				Guid newPropertyId = Guid.NewGuid();
				Guid oldPropertyId = property.Id;
				registryAdapter.MovePropertyCommand.Transaction = transaction;
				registryAdapter.MovePropertyCommand.Parameters.Clear();
				DbAdapterHelper.AddValueParameter(registryAdapter.MovePropertyCommand, StringTable.NewRecordIdParam(), newPropertyId);
				DbAdapterHelper.AddValueParameter(registryAdapter.MovePropertyCommand, StringTable.NewProcedureIdParam(), targetProcedureId);
				DbAdapterHelper.AddValueParameter(registryAdapter.MovePropertyCommand, StringTable.OldRecordIdParam(), oldPropertyId);
				registryAdapter.MovePropertyCommand.ExecuteNonQuery();
			}
			// Merging happens after all moves, so the item rows already hold their NewId and
			// SourceId.
			if (mergedItems != null) {
				mergedItems.Merge(items);
				mergedItems.Merge(groups);
			}
		}

		private static void ProcessEntryBatch(AccountDataSet entries, Guid sourceProcedureId, Guid targetProcedureId, RegistryAdapter registryAdapter, IDbTransaction transaction, bool force = false) {}

		private static void PurgeEntries(Guid sourceProcedureId, Guid targetProcedureId, RegistryAdapter registryAdapter, IDbTransaction transaction) {
		}

		/// <summary>
		/// Moves the items chosen by GetSelectByGroupForPhysicCommand into the target procedure,
		/// copies their files, and rewrites each item's claim reference to the copied claim.
		/// registry supplies the translation: an entry with Column06 set whose OwnerId2 equals the
		/// item's ClaimId provides its Identifier as the new claim id. If no entry matches, the
		/// original ClaimId is kept. Items without a ClaimId are moved with claimId null and
		/// ExtraData unchanged.
		/// </summary>
		private static void CopyMortgageesWithClaims(Guid sourceProcedureId, Guid targetProcedureId, RegistryAdapter registryAdapter, IDbTransaction transaction, CreditorRegistryDataSet registry, DebtAccount mergedItems = null) {
			ItemQueryAdapter groupAdapter = new ItemQueryAdapter(ref DbConnectionManager.Connection);
			ItemCommandSet itemAdapter = new ItemCommandSet(ref DbConnectionManager.Connection);
			DebtAccount items = new DebtAccount();
			itemAdapter.DataAdapter.SelectCommand = itemAdapter.GetSelectByGroupForPhysicCommand();
			itemAdapter.DataAdapter.SelectCommand.Transaction = transaction;
			DbAdapterHelper.AddValueParameter(itemAdapter.DataAdapter.SelectCommand, StringTable.ItemProcedureIdParam(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(sourceProcedureId)));
			itemAdapter.DataAdapter.Fill(items);
			// Both document folders are resolved once before the loop, because every item copies
			// its files from the source folder to the target folder.
			string sourceFolder = Conversions.ToString(DocumentPaths.GetDocumentFolderObject(sourceProcedureId, transaction));
			string targetFolder = Conversions.ToString(DocumentPaths.GetDocumentFolderObject(targetProcedureId, transaction));
			{
				foreach (DebtAccount.ItemListRow item in items.ItemList) {
					registryAdapter.MoveIGItemsCommand.Transaction = transaction;
					registryAdapter.MoveIGItemsCommand.Parameters.Clear();
					item.NewId = Guid.NewGuid();
					item.SourceId = item.Id;
					// claimId stays null when the item has no ClaimId; itemData stays the raw
					// ExtraData unless the mortgagee entry is rewritten below.
					Guid? claimId = default;
					string itemData = null;
					if (!item.IsExtraDataNull()) {
						itemData = item.ExtraData;
					}
					if (!item.IsClaimIdNull()) {
						claimId = item.ClaimId;
						// The first matching entry wins. Example: item ClaimId A and an entry with
						// Column06 set, OwnerId2 A and Identifier B give claimId B.
						foreach (CreditorRegistryDataSet.CreditorRegistryRow entry in registry.RegistryEntries) {
							if (!entry.IsColumn06Null() && entry.OwnerId2 == item.ClaimId) {
								claimId = entry.Identifier;
								break;
							}
						}
						// claimId.HasValue always holds here, since it was set from ClaimId above.
						// The JSON is rewritten only when ExtraData is non-empty and its top-level
						// object contains the MortgageeKey entry.
						if (!item.IsExtraDataNull() && !string.IsNullOrEmpty(item.ExtraData) && claimId.HasValue) {
							Dictionary<string, object> dictionary = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ExtraData);
							string key = StringTable.MortgageeKey();
							if (dictionary.ContainsKey(key)) {
								// Json.NET returns the mortgagee value as a JSON token rather than
								// a Mortgagee, so it is serialized and read back as one. Its
								// ClaimId is set to the Guid's string form, and the re-serialized
								// dictionary replaces ExtraData in the move.
								Mortgagee mortgagee = JsonConvert.DeserializeObject<Mortgagee>(JsonConvert.SerializeObject(RuntimeHelpers.GetObjectValue(dictionary[key])));
								mortgagee.ClaimId = claimId.Value.ToString();
								dictionary[key] = mortgagee;
								itemData = JsonConvert.SerializeObject(dictionary);
							}
						}
					}
					DbAdapterHelper.AddValueParameter(registryAdapter.MoveIGItemsCommand, StringTable.NewItemIdParam(), item.NewId);
					DbAdapterHelper.AddValueParameter(registryAdapter.MoveIGItemsCommand, StringTable.NewProcedureIdParam(), targetProcedureId);
					DbAdapterHelper.AddParameter(registryAdapter.MoveIGItemsCommand, StringTable.ClaimIdParam(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(claimId)), DbType.Guid);
					DbAdapterHelper.AddParameter(registryAdapter.MoveIGItemsCommand, StringTable.ItemDataParam(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(itemData)), DbType.String);
					DbAdapterHelper.AddValueParameter(registryAdapter.MoveIGItemsCommand, StringTable.OldItemIdParam(), item.SourceId);
					registryAdapter.MoveIGItemsCommand.ExecuteNonQuery();
					// Files are copied after the move command has run, keyed by the old and new
					// item ids.
					CopyFileSet(item.SourceId, item.NewId, sourceFolder, targetFolder);
				}
			}
			if (mergedItems != null) {
				mergedItems.Merge(items);
			}
		}

		/// <summary>
		/// Loads the source procedure's claim registry rows matching the given state and
		/// justification and copies them with CopyTreeMapping, passing default(Guid) as the
		/// delivery id. Returns CopyTreeMapping's map from each source node's OwnerId2 to the new
		/// node's BranchId.
		/// </summary>
		private static Dictionary<Guid, Guid> CopyMappedRecords(Guid sourceProcedureId, Guid targetProcedureId, byte state, byte justification, IDbTransaction transaction, CreditorRegistryDataSet mergedSet = null, bool isQualityControl = false) {
			CreditorRegistryDataSet registry = new CreditorRegistryDataSet();
			ClaimRegistryDataAccess claimAdapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
			claimAdapter.DataAdapter.SelectCommand = claimAdapter.SelectCommand;
			claimAdapter.DataAdapter.SelectCommand.Transaction = transaction;
			DbAdapterHelper.AddValueParameter(claimAdapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(sourceProcedureId)));
			DbAdapterHelper.AddValueParameter(claimAdapter.DataAdapter.SelectCommand, StringTable.StateParam(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(state)));
			DbAdapterHelper.AddValueParameter(claimAdapter.DataAdapter.SelectCommand, StringTable.JustificationParam(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(justification)));
			claimAdapter.DataAdapter.Fill(registry);
			Dictionary<Guid, Guid> result = CopyTreeMapping(registry, sourceProcedureId, targetProcedureId, transaction, default(Guid), mergedSet, isQualityControl);
			return result;
		}

		/// <summary>
		/// Rebuilds in the target procedure every creditor chain that starts at a registry row
		/// matching RootRowsFilter. Then, for each copied chain row that passes ChainRowsFilter, it
		/// copies the node chains and, for every copied node, that node's leaf chains and account
		/// chains. It returns a map from each source node's OwnerId2 to the new BranchId;
		/// Dictionary.Add throws if two nodes share an OwnerId2. registry is used as scratch space
		/// and is cleared during the call, so its rows cannot be relied on afterward.
		/// </summary>
		private static Dictionary<Guid, Guid> CopyTreeMapping(CreditorRegistryDataSet registry, Guid sourceProcedureId, Guid targetProcedureId, IDbTransaction transaction, Guid deliveryId = default(Guid), CreditorRegistryDataSet mergedSet = null, bool isQualityControl = false) {
			Dictionary<Guid, Guid> dictionary = new Dictionary<Guid, Guid>();
			ClaimRegistryDataAccess claimAdapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
			((AdapterBase) claimAdapter).InsertCommand.Transaction = transaction;
			// These commands must be bound to the transaction before InsertChainLinks runs,
			// because it calls Update and executes both extra commands directly.
			claimAdapter.UpdateIsRootCommand.Transaction = transaction;
			claimAdapter.UpdatePrevCommand.Transaction = transaction;
			// Copy followed by Clear yields an empty data set with registry's schema, which
			// collects the new chain rows.
			CreditorRegistryDataSet copied = (CreditorRegistryDataSet) registry.Copy();
			copied.Clear();
			// relations maps old creditor ids to new ones. InsertNodeChain uses it to choose the
			// new creditor for follow-up nodes loaded from the database.
			Dictionary<Guid, Guid> relations = new Dictionary<Guid, Guid>();
			// All root chains are written before the loop below clears registry, because
			// InsertChainLinks walks each chain inside registry.
			DataRow[] rootRows = registry.Creditors.Select(StringTable.RootRowsFilter());
			for (int i = 0; i < rootRows.Length; i = checked(i + 1)) {
				CreditorRegistryDataSet.CreditorRow creditor = (CreditorRegistryDataSet.CreditorRow) rootRows[i];
				// state and justification are passed as 0 here, whatever values CopyMappedRecords
				// used to load the rows.
				InsertChainLinks(claimAdapter, registry, copied, creditor, targetProcedureId, deliveryId, transaction, 0, 0, ref relations);
			}
			// Chains are read back from the copied rows, so chainCreditor.OwnerId is the new row's
			// own id (set in InsertChainLinks) and becomes the right id for its nodes.
			DataRow[] chainRows = copied.Creditors.Select(StringTable.ChainRowsFilter());
			for (int j = 0; j < chainRows.Length; j = checked(j + 1)) {
				CreditorRegistryDataSet.CreditorRow chainCreditor = (CreditorRegistryDataSet.CreditorRow) chainRows[j];
				// Clearing the reused scratch set drops the caller's rows and any rows of the
				// previous chain.
				registry.Clear();
				// nodes is fresh per chain, so InsertNodeChain can resolve node references only
				// against nodes of this chain copied earlier.
				CreditorRegistryDataSet nodes = new CreditorRegistryDataSet();
				NodeAdapter nodeAdapter = new NodeAdapter(ref DbConnectionManager.Connection);
				((AdapterBase) nodeAdapter).InsertCommand.Transaction = transaction;
				nodeAdapter.UpdateIsRootCommand.Transaction = transaction;
				nodeAdapter.UpdatePrevCommand.Transaction = transaction;
				nodeAdapter.DataAdapter.SelectCommand = nodeAdapter.SelectByRegistryIdCommand;
				nodeAdapter.DataAdapter.SelectCommand.Transaction = transaction;
				DbAdapterHelper.AddValueParameter(nodeAdapter.DataAdapter.SelectCommand, StringTable.RegistryIdParam(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(chainCreditor.GroupId)));
				nodeAdapter.DataAdapter.Fill(registry);
				// NodeRowsSort fixes the copy order, which matters because InsertNodeChain can
				// remap ReferenceId3 only to nodes already in nodes.
				DataRow[] nodeRows = registry.RegistryEntries.Select(StringTable.NodeRowsFilter(), StringTable.NodeRowsSort());
				for (int k = 0; k < nodeRows.Length; k = checked(k + 1)) {
					CreditorRegistryDataSet.CreditorRegistryRow entry = (CreditorRegistryDataSet.CreditorRegistryRow) nodeRows[k];
					InsertNodeChain(nodeAdapter, registry, nodes, entry, chainCreditor.OwnerId, transaction, relations, isQualityControl, false);
				}
				CreditorRegistryDataSet linkedRows = new CreditorRegistryDataSet();
				// Every row collected in nodes, whether a head or a follow-up, gets its items,
				// leaf chains and account chains attached to it.
				IEnumerator<CreditorRegistryDataSet.CreditorRegistryRow> enumerator = nodes.RegistryEntries.GetEnumerator();
				{
					while (enumerator.MoveNext()) {
						CreditorRegistryDataSet.CreditorRegistryRow node = enumerator.Current;
						registry.Clear();
						linkedRows.Clear();
						ItemCommandSet itemAdapter = new ItemCommandSet(ref DbConnectionManager.Connection);
						itemAdapter.GetUpdateCreditorIdByManProcIdCommand().Transaction = transaction;
						// The update gets the new node's BranchId as the new claim id, the source
						// node's OwnerId2 as the old one, and the target procedure id, which
						// scopes it to the target procedure.
						DbAdapterHelper.AddValueParameter(itemAdapter.GetUpdateCreditorIdByManProcIdCommand(), StringTable.NewClaimIdParam(), node.BranchId);
						DbAdapterHelper.AddValueParameter(itemAdapter.GetUpdateCreditorIdByManProcIdCommand(), StringTable.OldClaimIdParam(), node.OwnerId2);
						DbAdapterHelper.AddValueParameter(itemAdapter.GetUpdateCreditorIdByManProcIdCommand(), StringTable.LocalText649(), targetProcedureId);
						itemAdapter.GetUpdateCreditorIdByManProcIdCommand().ExecuteNonQuery();
						HistoryStore historyStore = new HistoryStore(ref DbConnectionManager.Connection);
						((AdapterBase) historyStore).InsertCommand.Transaction = transaction;
						// SelectPayments and SelectTransferAccount need the transaction because
						// InsertLeafChain executes them directly.
						historyStore.SelectPayments.Transaction = transaction;
						historyStore.SelectTransferAccount.Transaction = transaction;
						historyStore.DataAdapter.SelectCommand = historyStore.InsertHistory;
						historyStore.DataAdapter.SelectCommand.Transaction = transaction;
						DbAdapterHelper.AddValueParameter(historyStore.DataAdapter.SelectCommand, StringTable.ClaimIdParam(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(node.OwnerId2)));
						DbAdapterHelper.AddValueParameter(historyStore.DataAdapter.SelectCommand, StringTable.DateParam(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(DateTime.MaxValue.Date)));
						historyStore.DataAdapter.Fill(registry);
						// registry was cleared just before the fill, so leafRows holds only this
						// node's history rows.
						DataRow[] leafRows = registry.Creditors2.Select(StringTable.LeafRowsFilter());
						for (int l = 0; l < leafRows.Length; l = checked(l + 1)) {
							CreditorRegistryDataSet.CreditorRow2 leaf = (CreditorRegistryDataSet.CreditorRow2) leafRows[l];
							InsertLeafChain(historyStore, registry, linkedRows, leaf, node.BranchId);
						}
						// Both sets are cleared again so the account chains start from an empty
						// scratch set and an empty target set.
						registry.Clear();
						linkedRows.Clear();
						ItemAdapter itemChainAdapter = new ItemAdapter(ref DbConnectionManager.Connection);
						((AdapterBase) itemChainAdapter).InsertCommand.Transaction = transaction;
						itemChainAdapter.UpdateRootCommand.Transaction = transaction;
						itemChainAdapter.UpdatePrevCommand.Transaction = transaction;
						itemChainAdapter.DataAdapter.SelectCommand = itemChainAdapter.SelectByClaimCommand;
						itemChainAdapter.DataAdapter.SelectCommand.Transaction = transaction;
						DbAdapterHelper.AddValueParameter(itemChainAdapter.DataAdapter.SelectCommand, StringTable.ClaimIdParam(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(node.OwnerId2)));
						itemChainAdapter.DataAdapter.Fill(registry);
						DataRow[] accountRows = registry.Accounts.Select(StringTable.ItemRowsFilter());
						for (int m = 0; m < accountRows.Length; m = checked(m + 1)) {
							CreditorRegistryDataSet.CreditorAccountRow account = (CreditorRegistryDataSet.CreditorAccountRow) accountRows[m];
							InsertItemChain(itemChainAdapter, registry, linkedRows, account, node.BranchId);
						}
						dictionary.Add(node.OwnerId2, node.BranchId);
					}
				}
				// Merging once per chain lets mergedSet gather nodes from every chain, and from
				// earlier calls when the caller passes the same set again.
				if (mergedSet != null) {
					mergedSet.Merge(nodes);
				}
			}
			if (mergedSet != null) {
				// Every OwnerId2 that has at least one row with MergeKey set gets a new Guid,
				// written to SupplierId on all rows with that OwnerId2, marked or not. Example: R1
				// (OwnerId2 X, MergeKey set), R2 (X, no MergeKey) and R3 (Y, no MergeKey) give R1
				// and R2 the same new SupplierId and leave R3 unchanged.
				List<Guid> list = mergedSet.RegistryEntries.Where(row => !row.IsMergeKeyNull()).Select(row => row.OwnerId2).Distinct().ToList();
				if (list.Count > 0) {
					foreach (Guid item in list) {
						object mergingAreaUid = Guid.NewGuid();
						foreach (CreditorRegistryDataSet.CreditorRegistryRow entry in mergedSet.RegistryEntries.Where(row => row.OwnerId2 == item)) {
							entry.SupplierId = ((Guid?) mergingAreaUid) ?? default(Guid);
						}
					}
					// The set is saved only when at least one such OwnerId2 was found; otherwise
					// this call does not save mergedSet.
					AmountQueries.SaveDataSet(mergedSet, transaction, null);
				}
			}
			return dictionary;
		}

		/// <summary>
		/// Copies the chain that starts at erTask from om into nm and saves each row through
		/// claimAdapter as soon as it is added. The head's OwnerId is its own Id. Each follower
		/// gets ParentId from the previous new row's OwnerId and SessionId from the head's.
		/// Example: old A, B, C become A', B', C' with B'.ParentId = A', C'.ParentId = B', and
		/// SessionId = A' on both. Each old-to-new Id pair goes into erTaskRelations, whose Add
		/// throws if the same old row is copied twice into one map.
		/// </summary>
		internal static void InsertChainLinks(ClaimRegistryDataAccess claimAdapter, CreditorRegistryDataSet om, CreditorRegistryDataSet nm, CreditorRegistryDataSet.CreditorRow erTask, Guid newRightUid, [Optional] Guid claimOrApplAgreeDeliveryUid, [Optional, DefaultParameterValue(null)] IDbTransaction transaction, [Optional, DefaultParameterValue((byte) 0)] byte state, [Optional, DefaultParameterValue((byte) 0)] byte justification, ref Dictionary<Guid, Guid> erTaskRelations) {
			CreditorRegistryDataSet.CreditorRow newRow = DataSetLoader2.CreateEntry(nm);
			CopyItemFields(erTask, newRow, newRightUid, claimOrApplAgreeDeliveryUid, state, justification, transaction);
			nm.Creditors.AddRow(newRow);
			newRow.OwnerId = newRow.Id;
			erTaskRelations?.Add(erTask.Id, newRow.Id);
			// Update sends only rows not yet saved, because by default the adapter accepts changes
			// after each update, so calling it again on the growing nm does not insert earlier
			// rows again.
			claimAdapter.DataAdapter.Update(nm);
			// UpdateIsRootCommand runs right after the head is stored and before any follower;
			// UpdatePrevCommand runs once after the last follower.
			claimAdapter.UpdateIsRootCommand.ExecuteNonQuery();
			CreditorRegistryDataSet.CreditorRow current = erTask;
			CreditorRegistryDataSet.CreditorRow previousNew = newRow;
			var prevId = newRow.OwnerId;
			// The walk goes on while the current row's Value16 is set; the next row is the first
			// row of om whose TraceId equals the current row's TraceId.
			while (!current.IsValue16Null()) {
				current = om.Creditors.Where(row => row.TraceId == current.TraceId).ElementAtOrDefault(0);
				newRow = DataSetLoader2.CreateEntry(nm);
				CopyItemFields(current, newRow, newRightUid, claimOrApplAgreeDeliveryUid, state, justification, transaction);
				erTaskRelations?.Add(current.Id, newRow.Id);
				nm.Creditors.AddRow(newRow);
				newRow.OwnerId = newRow.Id;
				newRow.ParentId = previousNew.OwnerId;
				newRow.SessionId = prevId;
				claimAdapter.DataAdapter.Update(nm);
				previousNew = newRow;
			}
			claimAdapter.UpdatePrevCommand.ExecuteNonQuery();
		}

		/// <summary>
		/// Copies the node chain starting at rtErTask into nm under newRightUid and saves each row
		/// through nodeAdapter. The head's BranchId and ProfileId are its own Identifier; each
		/// follower takes AgentId from the last row created and ProfileId from the head. The next
		/// source row is looked up in om by Created equal to the current ContractId, or else loaded
		/// with AmountQueries.LoadFirst. A row loaded that way is copied only if harRelation maps
		/// its CreditorId, and then it is filed under the mapped creditor instead of newRightUid.
		/// </summary>
		private static void InsertNodeChain(NodeAdapter nodeAdapter, CreditorRegistryDataSet om, CreditorRegistryDataSet nm, CreditorRegistryDataSet.CreditorRegistryRow rtErTask, Guid newRightUid, IDbTransaction transaction, Dictionary<Guid, Guid> harRelation, bool isQualityControl = false, bool isSuspened = false) {
			CreditorRegistryDataSet.CreditorRegistryRow newRow = AmountQueries.CreateNewItem(nm);
			CopyPlanFields(rtErTask, newRow, newRightUid, isQualityControl);
			// For a source node with a Group, ReferenceId3 is redirected to the BranchId of an
			// already copied node in nm whose OwnerId2 equals the source's ReferenceId3. With
			// several matches the last one wins; with none, the value from CopyPlanFields stays.
			if (!rtErTask.IsGroupNull()) {
				using (IEnumerator<CreditorRegistryDataSet.CreditorRegistryRow> enumerator = nm.RegistryEntries.Where(row => row.OwnerId2 == rtErTask.ReferenceId3).GetEnumerator()) {
					while (enumerator.MoveNext()) {
						CreditorRegistryDataSet.CreditorRegistryRow match = enumerator.Current;
						newRow.ReferenceId3 = match.BranchId;
					}
				}
			}
			// Source rows for rtErTask.Identifier are loaded into om before the walk, which
			// searches om first for each next row.
			LedgerRepository.FillByGuidAndDate(rtErTask.Identifier, DateTime.MaxValue, om, transaction);
			nm.RegistryEntries.AddRow(newRow);
			newRow.BranchId = newRow.Identifier;
			newRow.ProfileId = newRow.Identifier;
			nm.Merge(nm.RegistryEntries);
			nodeAdapter.DataAdapter.Update(nm);
			nodeAdapter.UpdateIsRootCommand.ExecuteNonQuery();
			CreditorRegistryDataSet.CreditorRegistryRow current = rtErTask;
			CreditorRegistryDataSet.CreditorRegistryRow previousNew = newRow;
			var prevFixationId = newRow.BranchId;
			// current becomes null when LoadFirst finds nothing, which ends the walk.
			while (current != null && !current.IsColumn37Null()) {
				CreditorRegistryDataSet.CreditorRegistryRow previous = current;
				// lastNew is captured before the step, so after a skipped row the next copied row
				// still links to the last row actually created.
				CreditorRegistryDataSet.CreditorRegistryRow lastNew = previousNew;
				current = om.RegistryEntries.Where(row => row.Created == current.ContractId).ElementAtOrDefault(0);
				if (current == null) {
					current = AmountQueries.LoadFirst(previous.ContractId, transaction);
					// Example: if the loaded row's CreditorId C was copied to C' by
					// InsertChainLinks, the new row is filed under C'. If C is not in harRelation,
					// nothing is written for that row, but the walk continues from it.
					if (current != null && harRelation.ContainsKey(current.CreditorId)) {
						Guid mappedRightUid = harRelation[current.CreditorId];
						newRow = AmountQueries.CreateNewItem(nm);
						CopyPlanFields(current, newRow, mappedRightUid, isQualityControl);
						nm.RegistryEntries.AddRow(newRow);
						newRow.BranchId = newRow.Identifier;
						newRow.AgentId = lastNew.BranchId;
						newRow.ProfileId = prevFixationId;
						nodeAdapter.DataAdapter.Update(nm);
						previousNew = newRow;
					}
				} else {
					newRow = AmountQueries.CreateNewItem(nm);
					CopyPlanFields(current, newRow, newRightUid, isQualityControl);
					nm.RegistryEntries.AddRow(newRow);
					newRow.BranchId = newRow.Identifier;
					newRow.AgentId = lastNew.BranchId;
					newRow.ProfileId = prevFixationId;
					nodeAdapter.DataAdapter.Update(nm);
					previousNew = newRow;
				}
			}
			nodeAdapter.UpdatePrevCommand.ExecuteNonQuery();
		}

		/// <summary>
		/// Copies the leaf chain starting at rrTask into nm under newRightUid and saves each row
		/// through historyStore as it is added. The head's GroupId is its own RegistryId; each
		/// follower takes OwnerId from the previous new row's GroupId and ParentId from the head's.
		/// SelectPayments runs after the head is stored and SelectTransferAccount after the last
		/// follower. The next source row is the first row of om with the current row's Note, and
		/// the walk stops once Cole is null.
		/// </summary>
		private static void InsertLeafChain(HistoryStore historyStore, CreditorRegistryDataSet om, CreditorRegistryDataSet nm, CreditorRegistryDataSet.CreditorRow2 rrTask, Guid newRightUid) {
			CreditorRegistryDataSet.CreditorRow2 newRow = LedgerRepository.CreateEntry(nm);
			CopyOrderFields(rrTask, newRow, newRightUid);
			nm.Creditors2.AddRow(newRow);
			newRow.GroupId = newRow.RegistryId;
			nm.Merge(nm.Creditors2.GetChanges(DataRowState.Added));
			historyStore.DataAdapter.Update(nm);
			historyStore.SelectPayments.ExecuteNonQuery();
			CreditorRegistryDataSet.CreditorRow2 current = rrTask;
			CreditorRegistryDataSet.CreditorRow2 previousNew = newRow;
			var prevRightUid = newRow.GroupId;
			while (!current.IsColeNull()) {
				current = om.Creditors2.Where(row => row.Note == current.Note).ElementAtOrDefault(0);
				newRow = LedgerRepository.CreateEntry(nm);
				CopyOrderFields(current, newRow, newRightUid);
				nm.Creditors2.AddRow(newRow);
				newRow.GroupId = newRow.RegistryId;
				newRow.OwnerId = previousNew.GroupId;
				newRow.ParentId = prevRightUid;
				historyStore.DataAdapter.Update(nm);
				previousNew = newRow;
			}
			historyStore.SelectTransferAccount.ExecuteNonQuery();
		}

		/// <summary>
		/// Copies the account chain starting at orErTask into nm under newRightUid and saves each
		/// row through itemAdapter as it is added. The head's CurrencyId is its own Key; each
		/// follower takes BranchId from the previous new row's CurrencyId and OwnerId from the
		/// head's. UpdateRootCommand runs after the head is stored and UpdatePrevCommand after the
		/// last follower. The next source row is the first row of om with the current row's RefKey,
		/// and the walk stops once Column6 is null.
		/// </summary>
		private static void InsertItemChain(ItemAdapter itemAdapter, CreditorRegistryDataSet om, CreditorRegistryDataSet nm, CreditorRegistryDataSet.CreditorAccountRow orErTask, Guid newRightUid) {
			CreditorRegistryDataSet.CreditorAccountRow newRow = DataGateway.CreateRecord(nm);
			CopyLineFields(orErTask, newRow, newRightUid);
			nm.Accounts.AddRow(newRow);
			newRow.CurrencyId = newRow.Key;
			nm.Merge(nm.Accounts);
			itemAdapter.DataAdapter.Update(nm);
			itemAdapter.UpdateRootCommand.ExecuteNonQuery();
			CreditorRegistryDataSet.CreditorAccountRow current = orErTask;
			CreditorRegistryDataSet.CreditorAccountRow previousNew = newRow;
			var prevRightUid = newRow.CurrencyId;
			while (!current.IsColumn6Null()) {
				current = om.Accounts.Where(row => row.RefKey == current.RefKey).ElementAtOrDefault(0);
				newRow = DataGateway.CreateRecord(nm);
				CopyLineFields(current, newRow, newRightUid);
				nm.Accounts.AddRow(newRow);
				newRow.CurrencyId = newRow.Key;
				newRow.BranchId = previousNew.CurrencyId;
				newRow.OwnerId = prevRightUid;
				itemAdapter.DataAdapter.Update(nm);
				previousNew = newRow;
			}
			itemAdapter.UpdatePrevCommand.ExecuteNonQuery();
		}
	}
}
