/*
 * Loads, numbers, ranks and deletes rows of CreditorRegistryDataSet through
 * ClaimRegistryDataAccess adapters opened on the shared DbConnectionManager.Connection. Most
 * loaders pick one prepared select command, bind parameters through DbAdapterHelper, may append an
 * active-only filter to its text, and Fill a caller's data set, wrapping failures in
 * DataAccessException. LoadRegistry combines these loaders with per-contact imports, declined
 * descriptions, amount sums from CalculateAmounts and ranks from ApplyEntryStatuses. Entries form
 * chains linked by TraceId and ParentId under a root whose Id equals SessionId, and the save and
 * delete methods rewire those links inside one transaction. Several methods that take an optional
 * transaction begin and commit their own when none is given.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using App.Data;
using App.Data2;
using App.Data4;
using App.Reporting;
using App.Resources;
using AmaCore;
using AppointmentSync;
using CreditorRegistry;
using DataSync;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Reporting;
using OBVEVO.Domain.Declension;
using CreditorRow = CreditorRegistry.CreditorRegistryDataSet.CreditorRow;
using CreditorRow2 = CreditorRegistry.CreditorRegistryDataSet.CreditorRow2;
using CreditorRegistryRow = CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow;
using ContactRow = CreditorRegistry.BankContactCollection.ContactRow;
using ContactTable = CreditorRegistry.BankContactCollection.ContactTable;

namespace DataAccess
{
	/// <summary>
	/// ComVisible exposes the class to COM. Every member is static, so callers share
	/// DbConnectionManager.Connection and there is no per-instance state.
	/// </summary>
	[ComVisible(true)]
	public class DataSetLoader2
	{
		/// <summary>
		/// Creates a detached row with a fresh Guid Id. The row is not added to Entries, so the
		/// caller must add it, as SaveEntryInTransaction does with AddRow.
		/// </summary>
		public static CreditorRow CreateEntry(CreditorRegistryDataSet dataSet)
		{
			CreditorRow row = dataSet.Entries.NewEntryRow();
			row.Id = Guid.NewGuid();
			return row;
		}

		/// <summary>
		/// Fills dataSet with the entry matching id. With no transaction it begins a ReadCommitted
		/// one on the shared connection and commits it after the fill. With a supplied transaction
		/// it leaves the commit to the caller.
		/// </summary>
		public static void LoadDataSetInTransaction(Guid id, CreditorRegistryDataSet dataSet, IDbTransaction transaction = null)
		{
			var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
			IDbTransaction currentTransaction;
			if (transaction == null)
				currentTransaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
			else
				currentTransaction = transaction;

			try
			{
				// Reads the select command as seen through AdapterBase and makes it the adapter's
				// active select, so the Id parameter below is bound on that command.
				adapter.DataAdapter.SelectCommand = ((AdapterBase)adapter).SelectCommand;
				// Enlists the fill in the chosen transaction so the read runs within its scope.
				adapter.DataAdapter.SelectCommand.Transaction = currentTransaction;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.IdParameter(), RecordHelper.ToDbValue(id));
				adapter.DataAdapter.Fill(dataSet);
				// Only a transaction begun here is committed here.
				if (transaction == null)
					currentTransaction.Commit();
			}
			catch (Exception ex)
			{
				// Rolls back whichever transaction was used, including one supplied by the caller,
				// so the caller's unit of work is undone as well.
				currentTransaction.Rollback();
				throw new DataAccessException(StringTable.LoadEntriesError(), ex);
			}
		}

		/// <summary>
		/// Returns the first entry loaded for id, or null when none matched. Any failure, including
		/// the DataAccessException raised by LoadDataSetInTransaction, is wrapped once more with
		/// the load-entry message.
		/// </summary>
		public static CreditorRow LoadDetailsOfEntry(Guid id, IDbTransaction transaction = null)
		{
			try
			{
				var dataSet = new CreditorRegistryDataSet();
				LoadDataSetInTransaction(id, dataSet, transaction);
				if (dataSet.Entries.RowCount > 0)
					return dataSet.Entries[0];
				return null;
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.LoadEntryError(), ex);
			}
		}

		/// <summary>
		/// Fills through SelectAllByManProcIdCommand, keyed by the parameter named by
		/// StringTable.LocalText649(). It runs on the given connection or, when that is null, on
		/// the shared one, and no transaction is attached to the command.
		/// </summary>
		public static void LoadDataSetOnConnection(Guid id, CreditorRegistryDataSet dataSet, IDbConnection connection = null)
		{
			ClaimRegistryDataAccess adapter = null;
			try
			{
				if (connection == null)
					connection = DbConnectionManager.Connection;
				adapter = new ClaimRegistryDataAccess(ref connection);
				adapter.DataAdapter.SelectCommand = adapter.SelectAllByManProcIdCommand;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(id));
				adapter.DataAdapter.Fill(dataSet);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.LoadByManProcError(), ex);
			}
		}

		/// <summary>
		/// Uses a select command that the adapter builds from id, so no parameter is bound here.
		/// Any failure is wrapped with the by-id error message.
		/// </summary>
		public static void LoadDataSetByOwner(Guid id, CreditorRegistryDataSet dataSet)
		{
			ClaimRegistryDataAccess adapter = null;
			try
			{
				adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
				adapter.DataAdapter.SelectCommand = adapter.BuildSelectByIdQuery(id);
				adapter.DataAdapter.Fill(dataSet);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.LoadByIdError(), ex);
			}
		}

		/// <summary>
		/// Twin of LoadDataSetByOwner that asks the adapter for its alternative by-id query and
		/// reports failures with its own message.
		/// </summary>
		public static void LoadDataSetByKey(Guid id, CreditorRegistryDataSet dataSet)
		{
			ClaimRegistryDataAccess adapter = null;
			try
			{
				adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
				adapter.DataAdapter.SelectCommand = adapter.BuildSelectByIdAltQuery(id);
				adapter.DataAdapter.Fill(dataSet);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.LoadByIdAltError(), ex);
			}
		}

		/// <summary>
		/// Loads entries through SelectAllByManProcIdWithoutCurrentCommand, then ranks them with
		/// ApplyEntryStatuses using ExportFormat.Csv, which may remove rows depending on that
		/// format. Failures carry the same message as LoadDataSetOnConnection.
		/// </summary>
		public static void LoadDataSetWithDefaults(Guid id, CreditorRegistryDataSet dataSet)
		{
			ClaimRegistryDataAccess adapter = null;
			try
			{
				adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
				adapter.DataAdapter.SelectCommand = adapter.SelectAllByManProcIdWithoutCurrentCommand;
				// Attaches whatever transaction the new adapter holds, which may be none.
				adapter.DataAdapter.SelectCommand.Transaction = adapter.Transaction;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(id));
				adapter.DataAdapter.Fill(dataSet);
				ApplyEntryStatuses(id, dataSet, ExportFormat.Csv);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.LoadByManProcError(), ex);
			}
		}

		/// <summary>
		/// Returns a new data set holding the entries that match the procedure, contact, queue and
		/// part. The adapter is created before the try, so a failure in its constructor escapes
		/// unwrapped, while fill failures are wrapped.
		/// </summary>
		public static CreditorRegistryDataSet LoadByKeysAndTypes(Guid manProcId, Guid contactId, byte queue, byte part)
		{
			var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
			var dataSet = new CreditorRegistryDataSet();
			try
			{
				adapter.DataAdapter.SelectCommand = adapter.SelectRegistryByContactIdCommand;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(manProcId));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.ContactIdParameter(), RecordHelper.ToDbValue(contactId));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.QueueParameter(), RecordHelper.ToDbValue(queue));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.PartParameter(), RecordHelper.ToDbValue(part));
				adapter.DataAdapter.Fill(dataSet);
				return dataSet;
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.LoadEntriesError(), ex);
			}
		}

		/// <summary>
		/// Like LoadByKeysAndTypes, but it adds a building id as an extra key and uses the
		/// building-and-contact command.
		/// </summary>
		public static CreditorRegistryDataSet LoadByThreeKeys(Guid manProcId, Guid buildingId, Guid contactId, byte queue, byte part)
		{
			var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
			var dataSet = new CreditorRegistryDataSet();
			try
			{
				adapter.DataAdapter.SelectCommand = adapter.SelectRegistryByBuildingAndContactIdCommand;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(manProcId));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.BuildingIdParameter(), RecordHelper.ToDbValue(buildingId));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.ContactIdParameter(), RecordHelper.ToDbValue(contactId));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.QueueParameter(), RecordHelper.ToDbValue(queue));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.PartParameter(), RecordHelper.ToDbValue(part));
				adapter.DataAdapter.Fill(dataSet);
				return dataSet;
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.LoadEntriesError(), ex);
			}
		}

		/// <summary>
		/// Loads the entries of a group while excluding currentId, through
		/// SelectByGroupIdWithoutCurrentCommand. Unlike the two loaders above, it creates the
		/// adapter inside the try, so constructor failures are wrapped too.
		/// </summary>
		public static CreditorRegistryDataSet LoadByThreeKeysFiltered(Guid manProcId, Guid currentId, Guid groupId, byte queue, byte part)
		{
			try
			{
				var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
				var dataSet = new CreditorRegistryDataSet();
				adapter.DataAdapter.SelectCommand = adapter.SelectByGroupIdWithoutCurrentCommand;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(manProcId));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.GroupIdParameter(), RecordHelper.ToDbValue(groupId));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.CurrentIdParameter(), RecordHelper.ToDbValue(currentId));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.QueueParameter(), RecordHelper.ToDbValue(queue));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.PartParameter(), RecordHelper.ToDbValue(part));
				adapter.DataAdapter.Fill(dataSet);
				return dataSet;
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.LoadByGroupError(), ex);
			}
		}

		/// <summary>
		/// Appends the matching entries for a creditor and building to dataSet. With includeAll
		/// false the active-only filter text is appended to the command before the parameters are
		/// bound. The transaction is attached only when one is given.
		/// </summary>
		public static void LinkEntries(Guid manProcId, Guid contactId, Guid buildingId, CreditorRegistryDataSet dataSet, bool includeAll, IDbTransaction transaction = null)
		{
			var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
			try
			{
				adapter.DataAdapter.SelectCommand = adapter.SelectByCreditorForBuildingsCommand;
				if (!includeAll)
					adapter.DataAdapter.SelectCommand.CommandText += StringTable.ActiveOnlyFilter();
				if (transaction != null)
					adapter.DataAdapter.SelectCommand.Transaction = transaction;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(manProcId));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.ContactIdParameter(), RecordHelper.ToDbValue(contactId));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.BuildingIdParameter(), RecordHelper.ToDbValue(buildingId));
				adapter.DataAdapter.Fill(dataSet);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.LoadRegistryError(), ex);
			}
		}

		/// <summary>
		/// Like LinkEntries, but keyed by queue, part and contact instead of building. CanDelete
		/// calls it with includeAll true so that linked rows in any state are found.
		/// </summary>
		public static void LinkEntriesByType(Guid manProcId, byte queue, byte part, Guid contactId, CreditorRegistryDataSet dataSet, bool includeAll, IDbTransaction transaction = null)
		{
			var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
			try
			{
				adapter.DataAdapter.SelectCommand = adapter.SelectByCreditorCommand;
				if (!includeAll)
					adapter.DataAdapter.SelectCommand.CommandText += StringTable.ActiveOnlyFilter();
				if (transaction != null)
					adapter.DataAdapter.SelectCommand.Transaction = transaction;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(manProcId));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.QueueParameter(), RecordHelper.ToDbValue(queue));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.PartParameter(), RecordHelper.ToDbValue(part));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.ContactIdParameter(), RecordHelper.ToDbValue(contactId));
				adapter.DataAdapter.Fill(dataSet);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.LoadRegistryError(), ex);
			}
		}

		/// <summary>
		/// Fills dataSet for a queue, then flags as IsVerified each loaded entry whose Id also
		/// comes back from the grouped-claims query for the same queue. Rows not in that id list
		/// keep the IsVerified value they were loaded with.
		/// </summary>
		public static void LoadFilteredEntries(Guid manProcId, byte queue, CreditorRegistryDataSet dataSet, bool includeAll, IDbTransaction transaction = null)
		{
			var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
			try
			{
				adapter.DataAdapter.SelectCommand = adapter.SelectAllFirstSecondPartsCommand;
				if (!includeAll)
					adapter.DataAdapter.SelectCommand.CommandText = string.Concat(adapter.DataAdapter.SelectCommand.CommandText, StringTable.ActiveOnlyFilter());
				if (transaction != null)
					adapter.DataAdapter.SelectCommand.Transaction = transaction;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(manProcId));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.QueueParameter(), RecordHelper.ToDbValue(queue));
				adapter.DataAdapter.Fill(dataSet);

				// Runs the second query with the same includeAll and transaction, so both result
				// sets are drawn under the same filter and scope.
				List<Guid> groupedIds = GetFirstSecondPartIds(manProcId, queue, includeAll, transaction);
				// List.Contains is a linear scan, so this marking costs about entries times ids
				// comparisons.
				foreach (CreditorRow entry in dataSet.Entries.Where(row => groupedIds.Contains(row.Id)))
					entry.IsVerified = true;
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.LoadRegistryError(), ex);
			}
		}

		/// <summary>
		/// Returns only the Ids produced by SelectWithGroupClaimsFirstSecondPartsCommand for the
		/// queue, using a throwaway data set to collect them.
		/// </summary>
		private static List<Guid> GetFirstSecondPartIds(Guid manProcId, byte queue, bool includeAll, IDbTransaction transaction = null)
		{
			var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
			var dataSet = new CreditorRegistryDataSet();
			try
			{
				adapter.DataAdapter.SelectCommand = adapter.SelectWithGroupClaimsFirstSecondPartsCommand;
				if (!includeAll)
					adapter.DataAdapter.SelectCommand.CommandText = string.Concat(adapter.DataAdapter.SelectCommand.CommandText, StringTable.ActiveOnlyFilter());
				if (transaction != null)
					adapter.DataAdapter.SelectCommand.Transaction = transaction;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(manProcId));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.QueueParameter(), RecordHelper.ToDbValue(queue));
				adapter.DataAdapter.Fill(dataSet);
				return dataSet.Entries.Select(row => row.Id).ToList();
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.LoadIdsError(), ex);
			}
		}

		/// <summary>
		/// Counterpart of LoadFilteredEntries with no queue. It fills the building-assembly
		/// selection and marks IsVerified on the rows whose Id is returned by GetIds.
		/// </summary>
		public static void LoadFilteredByIds(Guid manProcId, CreditorRegistryDataSet dataSet, bool includeAll, IDbTransaction transaction = null)
		{
			var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
			try
			{
				adapter.DataAdapter.SelectCommand = adapter.SelectAllForBuildingAssemblyCommand;
				if (!includeAll)
					adapter.DataAdapter.SelectCommand.CommandText = string.Concat(adapter.DataAdapter.SelectCommand.CommandText, StringTable.ActiveOnlyFilter());
				if (transaction != null)
					adapter.DataAdapter.SelectCommand.Transaction = transaction;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(manProcId));
				adapter.DataAdapter.Fill(dataSet);

				List<Guid> groupedIds = GetIds(manProcId, includeAll, transaction);
				foreach (CreditorRow entry in dataSet.Entries.Where(row => groupedIds.Contains(row.Id)))
					entry.IsVerified = true;
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.LoadRegistryError(), ex);
			}
		}

		/// <summary>
		/// Returns the Ids from the grouped-claims building-assembly select, filled into a
		/// throwaway data set. An empty result yields an empty list.
		/// </summary>
		public static List<Guid> GetIds(Guid manProcId, bool includeAll, IDbTransaction transaction = null)
		{
			var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
			var dataSet = new CreditorRegistryDataSet();
			try
			{
				adapter.DataAdapter.SelectCommand = adapter.SelectWithGroupClaimsForBuildingAssemblyCommand;
				if (!includeAll)
					adapter.DataAdapter.SelectCommand.CommandText = string.Concat(adapter.DataAdapter.SelectCommand.CommandText, StringTable.ActiveOnlyFilter());
				if (transaction != null)
					adapter.DataAdapter.SelectCommand.Transaction = transaction;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(manProcId));
				adapter.DataAdapter.Fill(dataSet);
				return dataSet.Entries.Select(row => row.Id).ToList();
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.LoadIdsError(), ex);
			}
		}

		/// <summary>
		/// Loads the active entries for a creditor and contact, then narrows the command with one
		/// of two condition shapes chosen by firstFilter. The active-only filter is appended
		/// unconditionally here, unlike the loaders that take includeAll.
		/// </summary>
		public static void LoadLinkedEntries(Guid manProcId, Guid contactId, CreditorRegistryDataSet dataSet, IDbTransaction transaction = null, bool firstFilter = false)
		{
			var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
			try
			{
				adapter.DataAdapter.SelectCommand = adapter.SelectByCreditorAllCommand;
				adapter.DataAdapter.SelectCommand.CommandText += StringTable.ActiveOnlyFilter();
				if (transaction != null)
					adapter.DataAdapter.SelectCommand.Transaction = transaction;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(manProcId));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.ContactIdParameter(), RecordHelper.ToDbValue(contactId));
				// With firstFilter true the clause uses ClaimDataAccess.FilterColumn1 alone.
				// Otherwise it combines FilterColumn2 and FilterColumn3 with the three
				// ConditionText pieces.
				if (firstFilter)
				{
					adapter.DataAdapter.SelectCommand.CommandText += StringTable.CachedString772() + ClaimDataAccess.FilterColumn1;
				}
				else
				{
					adapter.DataAdapter.SelectCommand.CommandText += StringTable.ConditionTextA() + ClaimDataAccess.FilterColumn2;
					adapter.DataAdapter.SelectCommand.CommandText += StringTable.ConditionTextB() + ClaimDataAccess.FilterColumn3 + StringTable.ConditionTextC();
				}
				adapter.DataAdapter.Fill(dataSet);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.LoadRegistryError(), ex);
			}
		}

		/// <summary>
		/// Returns a new data set of the entries matching procedure and contact, read through
		/// SelectByManProcIdAndContactId.
		/// </summary>
		public static CreditorRegistryDataSet LoadByManProcAndContact(Guid manProcId, Guid contactId)
		{
			var dataSet = new CreditorRegistryDataSet();
			try
			{
				var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
				adapter.DataAdapter.SelectCommand = adapter.SelectByManProcIdAndContactId;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(manProcId));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.ContactIdParameter(), RecordHelper.ToDbValue(contactId));
				adapter.DataAdapter.Fill(dataSet);
				return dataSet;
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.LoadRegistryError(), ex);
			}
		}

		/// <summary>
		/// Chooses a select command from the queue and part pair, binds the parameters and fills
		/// dataSet. Four pairs with part 3, plus queue 3 or 10 with part 0, each get a dedicated
		/// command. Any other pair falls back to the general select, which is the only one that
		/// also receives the part parameter.
		/// </summary>
		public static void LoadByTypeCodes(Guid manProcId, byte queue, byte part, CreditorRegistryDataSet dataSet, bool includeAll = false, IDbTransaction transaction = null, QueryBuilder filter = null)
		{
			var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
			try
			{
				bool useTransaction = true;
				bool addPart = false;
				// Example: queue 44 with part 3 selects
				// SelectWithPenaltyCommandOutOfRegistryFourth, while queue 41 with part 1 matches
				// no branch and reaches the final else.
				if (queue == 3 && part == 3)
				{
					// For this pair the adapter's InsertCommand object is placed in the select
					// slot, so its text and parameters drive the fill.
					adapter.DataAdapter.SelectCommand = adapter.InsertCommand;
				}
				else if (queue == 10 && part == 3)
				{
					adapter.DataAdapter.SelectCommand = adapter.UpdateCommand;
				}
				else if (queue == 43 && part == 3)
				{
					adapter.DataAdapter.SelectCommand = adapter.DeleteCommand;
				}
				else if (queue == 44 && part == 3)
				{
					adapter.DataAdapter.SelectCommand = adapter.SelectWithPenaltyCommandOutOfRegistryFourth;
				}
				else if ((queue == 3 || queue == 10) && part == 0)
				{
					adapter.DataAdapter.SelectCommand = adapter.SelectByQueueAllCommand;
					// This is the only branch that leaves the command outside the caller's
					// transaction.
					useTransaction = false;
				}
				else if (queue == 50 && part == 3)
				{
					adapter.DataAdapter.SelectCommand = adapter.SelectWithPenaltyCommandPriorLiquidationQuota;
				}
				else
				{
					adapter.DataAdapter.SelectCommand = adapter.SelectCommand;
					addPart = true;
				}

				IDbCommand command = adapter.DataAdapter.SelectCommand;
				if (useTransaction && transaction != null)
					command.Transaction = transaction;
				DbAdapterHelper.AddValueParameter(command, StringTable.LocalText649(), RecordHelper.ToDbValue(manProcId));
				DbAdapterHelper.AddValueParameter(command, StringTable.QueueParameter(), RecordHelper.ToDbValue(queue));
				// Only the fallback select gets the part parameter. The dedicated commands are
				// bound with procedure and queue alone.
				if (addPart)
					DbAdapterHelper.AddValueParameter(command, StringTable.PartParameter(), RecordHelper.ToDbValue(part));

				// The active-only text is appended before any filter clause, so the final text
				// reads: base select, then active-only filter, then filter clause.
				if (!includeAll)
					command.CommandText += StringTable.ActiveOnlyFilter();

				if (filter != null)
				{
					// Rewrites the filter's where clause: one token is swapped for its
					// replacement, another token is removed, and each parameter name in the clause
					// becomes the placeholder text.
					string whereClause = filter.WhereClause.Replace(StringTable.WhereTokenA(), StringTable.WhereReplacementA()).Replace(StringTable.WhereTokenB(), StringTable.EmptyText());
					foreach (IDbDataParameter parameter in filter.Parameters)
						whereClause = whereClause.Replace(parameter.ParameterName, StringTable.ParameterPlaceholder());

					// The clause is appended only if something besides the where keyword and
					// whitespace remains. An empty filter therefore adds no text but still adds
					// its parameters.
					if (whereClause.Replace(StringTable.WhereKeyword(), StringTable.EmptyText()).Trim().Length > 0)
						command.CommandText += StringTable.CachedString772() + whereClause;

					// Filter parameters are added after the procedure, queue and optional part
					// parameters, in the filter's own order.
					foreach (IDbDataParameter parameter in filter.Parameters)
						DbAdapterHelper.AddValueParameter(command, parameter.ParameterName, RecordHelper.ToDbValue(parameter.Value));
				}

				adapter.DataAdapter.Fill(dataSet);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.LoadRegistryError(), ex);
			}
		}

		/// <summary>
		/// Sets each entry's Amount to the sum of Fee2 over matching claims of the procedure,
		/// rounded to two places, and can also let ClaimAllocator distribute claims to the entry.
		/// Only claims whose Identifier equals ProfileId, that are active, have a null Ordinal and
		/// are not verified are counted.
		/// </summary>
		private static void CalculateAmounts(Guid manProcId, CreditorRegistryDataSet dataSet, bool allocate)
		{
			CreditorRegistryDataSet claimsSet = AmountQueries.LoadByIdFiltered(manProcId, false, null);
			var allocatedClaims = new List<CreditorRegistryRow>();
			var allocationRows = new List<CreditorRow2>();

			// activeClaims is a deferred LINQ query, so each later use re-runs this filter over
			// claimsSet.Claims.
			IEnumerable<CreditorRegistryRow> activeClaims = claimsSet.Claims.Where(claim => claim.Identifier == claim.ProfileId && claim.IsActive && claim.IsOrdinalNull() && !claim.IsVerified);
			// Counted claims with Priority 3 and a non-null Column45 supply the group ids. Members
			// of those groups are then gathered from all claims, not only from the counted ones.
			List<Guid> groupIds = activeClaims.Where(claim => claim.Priority == 3 && !claim.IsColumn45Null()).Select(claim => claim.SupplierId).ToList();
			List<CreditorRegistryRow> groupMembers = claimsSet.Claims.Where(claim => !claim.IsColumn45Null() && groupIds.Contains(claim.SupplierId)).ToList();

			var linkedGroups = new Dictionary<Guid, List<Guid>>();
			// GroupBy yields each CreditorId once, so Add cannot hit a duplicate key. A creditor's
			// list may still repeat a supplier id when several member claims share it.
			foreach (IGrouping<Guid, Guid> group in groupMembers.GroupBy(claim => claim.CreditorId, claim => claim.SupplierId))
			{
				var links = new List<Guid>();
				links.AddRange(group);
				linkedGroups.Add(group.Key, links);
			}

			var flags = new Dictionary<Guid, bool>();
			// The allocation inputs are loaded only when allocate is set. Otherwise the empty
			// lists and dictionary stay as created.
			if (allocate)
			{
				allocatedClaims = activeClaims.ToList();
				allocationRows = LedgerRepository.LoadByIdTyped(manProcId).Allocations.ToList();
				flags = AccountRepository2.LoadFlags(manProcId);
			}

			foreach (CreditorRow entry in dataSet.Entries)
			{
				Guid contactId = entry.ContactId;
				byte queue = entry.Queue;
				byte part = entry.Part;

				// For queues 3, 10, 43 and 44 with part 3, the sum matches on contact, a status
				// code equal to the queue and a non-null Group, ignoring Priority. Linked group
				// supplier ids can then add claims of other creditors.
				if ((queue == 3 || queue == 10 || queue == 43 || queue == 44) && part == 3)
				{
					entry.Amount = activeClaims.Where(claim => claim.ContactId == contactId && claim.StatusCode == queue && !claim.IsGroupNull()).Sum(claim => claim.Fee2);
					if (linkedGroups.ContainsKey(entry.Id))
					{
						foreach (Guid linkId in linkedGroups[entry.Id])
						{
							// Each linked supplier id adds claims with that ReferenceId3, the same
							// status and the same priority, excluding claims whose CreditorId is
							// this entry.
							entry.Amount += activeClaims.Where(claim => !claim.IsGroupNull() && !claim.IsColumn45Null() && claim.ReferenceId3 == linkId && claim.StatusCode == queue && claim.Priority == part && claim.CreditorId != entry.Id).Sum(claim => claim.Fee2);
						}
					}
				}
				else
				{
					// Every other pair matches on contact, a status code equal to the queue and a
					// Priority equal to the part, with no Group condition.
					entry.Amount = activeClaims.Where(claim => claim.ContactId == contactId && claim.StatusCode == queue && claim.Priority == part).Sum(claim => claim.Fee2);
				}

				// Math.Round on a decimal rounds half to even by default, so 150.005 becomes
				// 150.00 and 150.015 becomes 150.02.
				entry.Amount = Math.Round(entry.Amount, 2);
				// Allocation runs after rounding, so ClaimAllocator sees the two-place Amount.
				if (allocate)
					ClaimAllocator.AllocateClaims(entry, allocatedClaims, allocationRows, flags);
			}
		}

		/// <summary>
		/// Builds the registry view for a procedure. It loads entries for one queue and part or for
		/// all pairs, imports grouped part-3 rows one per contact, writes a declined Description on
		/// each entry, and can also compute amounts and ranks. A Csv format also sets includeAll,
		/// so the direct loads skip the active-only filter.
		/// </summary>
		public static void LoadRegistry(Guid manProcId, CreditorRegistryDataSet dataSet, byte queue, byte part, bool calculateAmounts = false, ExportFormat format = ExportFormat.Excel, IDbTransaction transaction = null, bool applyStatuses = false, QueryBuilder filter = null, bool allocate = true)
		{
			// Dropping the primary key and making Id non-unique lets repeated loads and imports
			// add rows that share an Id without a constraint error.
			dataSet.Entries.PrimaryKey = null;
			dataSet.Entries.IdColumn.Unique = false;
			bool includeAll = format == ExportFormat.Csv;

			// Grouped pairs are loaded only through ImportQueueEntries below, never directly here.
			bool grouped = (queue == 3 || queue == 10 || queue == 43 || queue == 44 || queue == 50) && part == 3;
			if (!grouped)
			{
				// Both codes must be non-zero for a single load. If either is zero, for example
				// queue 3 with part 0, all nineteen pairs below are loaded.
				if (queue != 0 && part != 0)
				{
					LoadByTypeCodes(manProcId, queue, part, dataSet, includeAll, transaction, filter);
				}
				else
				{
					// Each pair is queue then part. None has part 3, because part-3 rows come from
					// the imports.
					byte[][] queueParts =
					{
						new byte[] { 1, 1 },
						new byte[] { 2, 1 },
						new byte[] { 10, 1 },
						new byte[] { 10, 2 },
						new byte[] { 10, 4 },
						new byte[] { 3, 1 },
						new byte[] { 3, 2 },
						new byte[] { 3, 4 },
						new byte[] { 41, 1 },
						new byte[] { 42, 1 },
						new byte[] { 43, 1 },
						new byte[] { 43, 2 },
						new byte[] { 43, 4 },
						new byte[] { 44, 1 },
						new byte[] { 44, 2 },
						new byte[] { 44, 4 },
						new byte[] { 50, 1 },
						new byte[] { 50, 2 },
						new byte[] { 50, 4 }
					};
					foreach (byte[] queuePart in queueParts)
						LoadByTypeCodes(manProcId, queuePart[0], queuePart[1], dataSet, includeAll, transaction, filter);
				}
			}

			// Each import runs only for queue 0 with part 0, or when the requested pair is that
			// import's queue with part 3. For example, queue 43 with part 3 runs just the third
			// call.
			ImportQueueEntries(ref dataSet, queue, part, manProcId, transaction, filter, 10);
			ImportQueueEntries(ref dataSet, queue, part, manProcId, transaction, filter, 3);
			ImportQueueEntries(ref dataSet, queue, part, manProcId, transaction, filter, 43);
			ImportQueueEntries(ref dataSet, queue, part, manProcId, transaction, filter, 44);
			ImportQueueEntries(ref dataSet, queue, part, manProcId, transaction, filter, 50);

			// Reads the debtor of the procedure's first row under the same transaction. An empty
			// procedure result throws at the index and aborts the whole load.
			bool hasDefaultDebtor = DebtorRepository.HasDefaultDebtor(ProcedureService.LoadByIdentifierInTransaction(manProcId, transaction).Procedures[0].DebtorId, transaction);
			foreach (CreditorRow entry in dataSet.Entries)
			{
				// Active entries are described as part 3 and have Part rewritten to 3, and the
				// later amount and status steps see that value.
				if (entry.IsActive)
				{
					entry.Description = TextUtils.DeclineCompoundNumber(entry.Queue, 3, hasDefaultDebtor, Padezh.Nominative);
					entry.Part = 3;
				}
				else
				{
					entry.Description = TextUtils.DeclineCompoundNumber(entry.Queue, entry.Part, hasDefaultDebtor, Padezh.Nominative);
				}
			}

			// Amounts are computed before statuses, and ApplyEntryStatuses may then remove rows
			// depending on format.
			if (calculateAmounts)
				CalculateAmounts(manProcId, dataSet, allocate);
			if (applyStatuses)
				ApplyEntryStatuses(manProcId, dataSet, format);
		}

		/// <summary>
		/// Loads the part-3 rows of targetQueue with the active-only filter applied, sorted by
		/// StringTable.EntrySortOrder(), and imports only the first row for each ContactId. The
		/// sort order therefore decides which row represents each contact.
		/// </summary>
		private static void ImportQueueEntries(ref CreditorRegistryDataSet dataSet, byte queue, byte part, Guid manProcId, IDbTransaction transaction, QueryBuilder filter, byte targetQueue)
		{
			if ((queue == 0 && part == 0) || (queue == targetQueue && part == 3))
			{
				var loaded = new CreditorRegistryDataSet();
				LoadByTypeCodes(manProcId, targetQueue, 3, loaded, false, transaction, filter);
				var importedContacts = new List<Guid>();
				// An empty filter expression selects every row, so only the sort is applied.
				DataRow[] rows = loaded.Entries.Select(StringTable.EmptyText(), StringTable.EntrySortOrder());
				foreach (DataRow row in rows)
				{
					var entry = (CreditorRow)row;
					if (!importedContacts.Contains(entry.ContactId))
					{
						// ImportRow copies the row's values and state into the target table, which
						// accepts duplicate Ids because LoadRegistry relaxed the key.
						dataSet.Entries.ImportRow(entry);
						importedContacts.Add(entry.ContactId);
					}
				}
			}
		}

		/// <summary>
		/// Loads entries through SelectByIdBuildingsCommand, keyed by the parameter named by
		/// StringTable.LocalText697().
		/// </summary>
		public static void LoadByOwner(Guid id, CreditorRegistryDataSet dataSet)
		{
			var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
			try
			{
				adapter.DataAdapter.SelectCommand = adapter.SelectByIdBuildingsCommand;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText697(), RecordHelper.ToDbValue(id));
				adapter.DataAdapter.Fill(dataSet);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.LoadBuildingsByIdError(), ex);
			}
		}

		/// <summary>
		/// Loads the entries for a procedure and building, enlisting the caller's transaction when
		/// one is given.
		/// </summary>
		public static void LoadByGuidPair(Guid manProcId, Guid buildingId, CreditorRegistryDataSet dataSet, IDbTransaction transaction = null)
		{
			var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
			try
			{
				adapter.DataAdapter.SelectCommand = adapter.SelectBuildingsByIdBuildingCommand;
				if (transaction != null)
					adapter.DataAdapter.SelectCommand.Transaction = transaction;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(manProcId));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.BuildingIdParameter(), RecordHelper.ToDbValue(buildingId));
				adapter.DataAdapter.Fill(dataSet);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.LoadBuildingsError(), ex);
			}
		}

		/// <summary>
		/// Loads building entries together with their claims and sets IsLocked on each entry. A
		/// named relation links Entries.IdColumn to Claims.Column01, so the data set must not
		/// already contain that relation, because adding it twice throws.
		/// </summary>
		public static void LoadWithChildren(Guid manProcId, CreditorRegistryDataSet dataSet, IDbTransaction transaction = null, bool unused = true, bool includeAll = false, bool applyStatuses = false)
		{
			var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
			try
			{
				adapter.DataAdapter.SelectCommand = adapter.SelectBuildingsCommand;
				if (transaction != null)
					adapter.DataAdapter.SelectCommand.Transaction = transaction;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(manProcId));
				if (!includeAll)
					adapter.DataAdapter.SelectCommand.CommandText = string.Concat(adapter.DataAdapter.SelectCommand.CommandText, StringTable.ActiveOnlyFilter());
				adapter.DataAdapter.Fill(dataSet);

				CreditorRegistryDataSet claimsSet = AmountQueries.LoadByIdFiltered(manProcId, false, null);
				dataSet.Relations.Add(StringTable.ClaimsRelationName(), dataSet.Entries.IdColumn, dataSet.Claims.Column01);
				// The merged claims become reachable through the relation as child rows of their
				// entries.
				dataSet.Claims.Merge(claimsSet.Claims);

				foreach (CreditorRow entry in dataSet.Entries)
				{
					List<CreditorRegistryRow> children = entry.GetChildRows(StringTable.ClaimsRelationName()).Cast<CreditorRegistryRow>().ToList();
					bool locked;
					// An entry can be locked only if at least one child is active and either
					// approved or has a null Ordinal; it is then locked only if no child is
					// unapproved. Example: an active approved child plus an inactive unapproved
					// child gives false, while a single active approved child gives true.
					if (children.Any(claim => claim.IsActive && (claim.IsApproved || claim.IsOrdinalNull())))
						locked = !children.Any(claim => !claim.IsApproved);
					else
						locked = false;
					entry.IsLocked = locked;
				}

				// includeAll chooses between ExportFormat.Csv and ExportFormat.Pdf for the status
				// pass.
				if (applyStatuses)
					ApplyEntryStatuses(manProcId, dataSet, includeAll ? ExportFormat.Csv : ExportFormat.Pdf);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.LoadBuildingsError(), ex);
			}
		}

		/// <summary>
		/// Loads the creditors of a building at a date, using the same own-or-caller transaction
		/// pattern and rollback behaviour as LoadDataSetInTransaction.
		/// </summary>
		public static void LoadAtDate(Guid buildingId, DateTime dateIn, CreditorRegistryDataSet dataSet, IDbTransaction transaction = null)
		{
			var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
			IDbTransaction currentTransaction = null;
			if (transaction == null)
				currentTransaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
			else
				currentTransaction = transaction;

			try
			{
				adapter.DataAdapter.SelectCommand = adapter.SelectCreditorsByBuildingCommand;
				adapter.DataAdapter.SelectCommand.Transaction = currentTransaction;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.BuildingIdParameter(), RecordHelper.ToDbValue(buildingId));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.DateInParameter(), RecordHelper.ToDbValue(dateIn));
				adapter.DataAdapter.Fill(dataSet);
				if (transaction == null)
					currentTransaction.Commit();
			}
			catch (Exception ex)
			{
				currentTransaction.Rollback();
				throw new DataAccessException(StringTable.LoadCreditorsByBuildingError(), ex);
			}
		}

		/// <summary>
		/// Loads the entries for a debtor and queue. Here queue is an int, while most loaders take
		/// a byte.
		/// </summary>
		public static void LoadByCode(Guid debtorId, int queue, CreditorRegistryDataSet dataSet)
		{
			var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
			try
			{
				adapter.DataAdapter.SelectCommand = adapter.SelectByDeptorAndQueueAllCommand;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.DebtorIdParameter(), RecordHelper.ToDbValue(debtorId));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.QueueParameter(), RecordHelper.ToDbValue(queue));
				adapter.DataAdapter.Fill(dataSet);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.LoadByDebtorError(), ex);
			}
		}

		/// <summary>
		/// Returns true when the count scalar for the contact is greater than zero. A DBNull result
		/// means false.
		/// </summary>
		public static bool HasRecord(Guid contactId, IDbTransaction transaction = null)
		{
			var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
			try
			{
				if (transaction != null)
					adapter.SelectCountByCreditorCommand.Transaction = transaction;
				DbAdapterHelper.AddValueParameter(adapter.SelectCountByCreditorCommand, StringTable.ContactIdParameter(), contactId);
				object count = adapter.SelectCountByCreditorCommand.ExecuteScalar();
				if (Information.IsDBNull(count))
					return false;
				return Conversions.ToLong(count) > 0L;
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.CountError(), ex);
			}
		}

		/// <summary>
		/// Reads label pairs for a contact. Each label joins the row's name, a separator text and
		/// the asset kind name, and is keyed by a SortOrder derived from the row's status.
		/// </summary>
		public static IEnumerable<KeyValuePair<SortOrder, string>> ReadLabels(Guid contactId, IDbTransaction transaction = null)
		{
			var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
			try
			{
				if (transaction != null)
					adapter.SelectQueueByCreditorCommand.Transaction = transaction;
				DbAdapterHelper.AddValueParameter(adapter.SelectQueueByCreditorCommand, StringTable.ContactIdParameter(), contactId);
				// The list is built completely inside the using block, so the reader is closed
				// before the caller sees any result.
				using (IDataReader reader = adapter.SelectQueueByCreditorCommand.ExecuteReader())
				{
					var labels = new List<KeyValuePair<SortOrder, string>>();

					while (reader.Read())
					{
						int status = Convert.ToInt32(reader[StringTable.CachedString708()]);
						object typeValue = reader[StringTable.CachedString742()];
						// A null or DBNull type column falls back to Guid.Empty before the asset
						// type lookup.
						Guid typeId = typeValue == null || Information.IsDBNull(typeValue) ? Guid.Empty : (Guid)typeValue;
						string typeName = RecordHelper.GetAssetKindName(RecordHelper.FindAssetType(typeId, null));
						object name = reader[StringTable.NameColumn()];
						// Operators.AddObject concatenates under Visual Basic late-bound rules,
						// and Conversions.ToString turns the result into a string.
						string text = Conversions.ToString(Operators.AddObject(Operators.AddObject(name, StringTable.LocalText487()), typeName));

						// Status 11 to 15 maps to Descending, exactly 100 maps to Ascending, and
						// anything else maps to Random. For example, status 12 gives Descending
						// and status 16 gives Random.
						if (status >= 11 && status <= 15)
							labels.Add(new KeyValuePair<SortOrder, string>(SortOrder.Descending, text));
						else if (status == 100)
							labels.Add(new KeyValuePair<SortOrder, string>(SortOrder.Ascending, text));
						else
							labels.Add(new KeyValuePair<SortOrder, string>(SortOrder.Random, text));
					}

					return labels;
				}
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.CountError(), ex);
			}
		}

		/// <summary>
		/// Counts distinct ids at the date through a SalesReport built for the procedure.
		/// </summary>
		public static long GetCountAt(Guid manProcId, DateTime date)
		{
			try
			{
				var report = new SalesReport(new Assignment(manProcId, null));
				return report.CountDistinctIdsUnfiltered(date);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.CountAtDateError(), ex);
			}
		}

		/// <summary>
		/// Sums ComputeSalesTotal for codes 1, 2 and 10 with zero extras, and for code 3 with 4 as
		/// the fourth argument.
		/// </summary>
		public static decimal GetSumAtDate(Guid manProcId, DateTime date)
		{
			try
			{
				var report = new SalesReport(new Assignment(manProcId, null));
				return report.ComputeSalesTotal(1, date, false, 0, 0)
					+ report.ComputeSalesTotal(2, date, false, 0, 0)
					+ report.ComputeSalesTotal(3, date, false, 4, 0)
					+ report.ComputeSalesTotal(10, date, false, 0, 0);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.SumAtDateError(), ex);
			}
		}

		/// <summary>
		/// Uses the net total for codes 1, 2 and 3 but the plain sales total for code 10. All extra
		/// arguments are zero.
		/// </summary>
		public static decimal GetSumAtDateB(Guid manProcId, DateTime date)
		{
			try
			{
				var report = new SalesReport(new Assignment(manProcId, null));
				return report.ComputeNetSalesTotal(1, date, false, 0, 0)
					+ report.ComputeNetSalesTotal(2, date, false, 0, 0)
					+ report.ComputeNetSalesTotal(3, date, false, 0, 0)
					+ report.ComputeSalesTotal(10, date, false, 0, 0);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.SumAtDateError(), ex);
			}
		}

		/// <summary>
		/// Adds the net totals for codes 41, 42, 43 and 44.
		/// </summary>
		public static decimal GetSumAtDateC(Guid manProcId, DateTime date)
		{
			try
			{
				var report = new SalesReport(new Assignment(manProcId, null));
				return report.ComputeNetSalesTotal(41, date, false, 0, 0)
					+ report.ComputeNetSalesTotal(42, date, false, 0, 0)
					+ report.ComputeNetSalesTotal(43, date, false, 0, 0)
					+ report.ComputeNetSalesTotal(44, date, false, 0, 0);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.SumAtDateError(), ex);
			}
		}

		/// <summary>
		/// Net total for code 50 alone.
		/// </summary>
		public static decimal GetSumAtDateD(Guid manProcId, DateTime date)
		{
			try
			{
				var report = new SalesReport(new Assignment(manProcId, null));
				return report.ComputeNetSalesTotal(50, date, false, 0, 0);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.SumAtDateError(), ex);
			}
		}

		/// <summary>
		/// Routes by queue: 41 to 44 use the out-of-register command, 50 uses the prior-quota
		/// command, and any other value uses the ordinary one. For example, queue 43 calls
		/// GetCountByOwnerB.
		/// </summary>
		public static long GetCountByType(Guid manProcId, Guid contactId, int queue, IDbTransaction transaction = null)
		{
			bool outOfRegister = queue >= 41 && queue <= 44;
			bool priorQuota = queue == 50;
			long number;
			if (outOfRegister)
				number = GetCountByOwnerB(manProcId, contactId, transaction);
			else if (priorQuota)
				number = GetCountByOwnerC(manProcId, contactId, transaction);
			else
				number = GetCountByOwner(manProcId, contactId, transaction);
			return number;
		}

		/// <summary>
		/// Returns the number the contact already holds in the procedure, via
		/// SelectCreditorNumberCommand. ToCount describes how the scalar is read.
		/// </summary>
		public static long GetCountByOwner(Guid manProcId, Guid contactId, IDbTransaction transaction = null)
		{
			try
			{
				IDbCommand command = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection).SelectCreditorNumberCommand;
				return ExecuteCountByOwner(manProcId, contactId, command, transaction);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.CreditorNumberError(), ex);
			}
		}

		public static long GetCountByOwnerB(Guid manProcId, Guid contactId, IDbTransaction transaction = null)
		{
			try
			{
				IDbCommand command = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection).SelectCreditorNumberOutOfRegister;
				return ExecuteCountByOwner(manProcId, contactId, command, transaction);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.CreditorNumberOutOfRegisterError(), ex);
			}
		}

		public static long GetCountByOwnerC(Guid manProcId, Guid contactId, IDbTransaction transaction = null)
		{
			try
			{
				IDbCommand command = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection).SelectCreditorNumberPriorLiquidationQuota;
				return ExecuteCountByOwner(manProcId, contactId, command, transaction);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.CreditorNumberPriorQuotaError(), ex);
			}
		}

		/// <summary>
		/// Enlists the command only when a transaction is given, binds procedure and contact, and
		/// converts the single scalar result.
		/// </summary>
		private static long ExecuteCountByOwner(Guid manProcId, Guid contactId, IDbCommand command, IDbTransaction transaction)
		{
			if (transaction != null)
				command.Transaction = transaction;
			DbAdapterHelper.AddValueParameter(command, StringTable.LocalText649(), manProcId);
			DbAdapterHelper.AddValueParameter(command, StringTable.ContactIdParameter(), contactId);
			return ToCount(command.ExecuteScalar());
		}

		/// <summary>
		/// DBNull yields 0, and a convertible value yields its long. A value that cannot be
		/// converted yields 1, so callers testing for greater than zero treat it as an existing
		/// number.
		/// </summary>
		private static long ToCount(object value)
		{
			try
			{
				if (Information.IsDBNull(value))
					return 0L;
				return Conversions.ToLong(value);
			}
			catch (Exception)
			{
				return 1L;
			}
		}

		/// <summary>
		/// Like GetCountByOwner, but also keyed by building.
		/// </summary>
		public static long GetCountByThreeKeys(Guid manProcId, Guid contactId, Guid buildingId, IDbTransaction transaction = null)
		{
			try
			{
				var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
				IDbCommand command = adapter.SelectCreditorNumberForBuildingCommand;
				if (transaction != null)
					command.Transaction = transaction;
				DbAdapterHelper.AddValueParameter(command, StringTable.LocalText649(), manProcId);
				DbAdapterHelper.AddValueParameter(command, StringTable.ContactIdParameter(), contactId);
				DbAdapterHelper.AddValueParameter(command, StringTable.BuildingIdParameter(), buildingId);
				return ToCount(command.ExecuteScalar());
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.CreditorNumberForBuildingError(), ex);
			}
		}

		/// <summary>
		/// Uses the same queue routing as GetCountByType, but returns the next free number for the
		/// whole procedure instead of a contact's existing one.
		/// </summary>
		public static long GetCountByTypeCode(Guid manProcId, int queue, IDbTransaction transaction = null)
		{
			bool outOfRegister = queue >= 41 && queue <= 44;
			bool priorQuota = queue == 50;
			long number;
			if (outOfRegister)
				number = GetCountC(manProcId, transaction);
			else if (priorQuota)
				number = GetCountD(manProcId, transaction);
			else
				number = GetCountB(manProcId, transaction);
			return number;
		}

		/// <summary>
		/// Next number from SelectNextNumberCommand, converted by ToNextNumber.
		/// </summary>
		public static long GetCountB(Guid manProcId, IDbTransaction transaction = null)
		{
			try
			{
				return ExecuteNextNumber(new ClaimRegistryDataAccess(ref DbConnectionManager.Connection).SelectNextNumberCommand, manProcId, transaction);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.NextNumberError(), ex);
			}
		}

		public static long GetCountC(Guid manProcId, IDbTransaction transaction = null)
		{
			try
			{
				return ExecuteNextNumber(new ClaimRegistryDataAccess(ref DbConnectionManager.Connection).SelectNextNumberForOutOfRegisterCommand, manProcId, transaction);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.NextNumberOutOfRegisterError(), ex);
			}
		}

		public static long GetCountD(Guid manProcId, IDbTransaction transaction = null)
		{
			try
			{
				return ExecuteNextNumber(new ClaimRegistryDataAccess(ref DbConnectionManager.Connection).SelectNextNumberForPriorLiquidationQuotaCommand, manProcId, transaction);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.NextNumberPriorQuotaError(), ex);
			}
		}

		/// <summary>
		/// Next number for a building. The transaction is assigned even when it is null.
		/// </summary>
		public static long GetCountE(Guid manProcId, Guid buildingId, IDbTransaction transaction = null)
		{
			try
			{
				IDbCommand command = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection).SelectNextNumberForBuilding;
				command.Transaction = transaction;
				DbAdapterHelper.AddValueParameter(command, StringTable.LocalText649(), manProcId);
				DbAdapterHelper.AddValueParameter(command, StringTable.BuildingIdParameter(), buildingId);
				return ToNextNumber(command.ExecuteScalar());
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.NextNumberForBuildingError(), ex);
			}
		}

		/// <summary>
		/// Binds only the procedure id, then assigns the transaction unconditionally, so a null
		/// transaction runs the command without one.
		/// </summary>
		private static long ExecuteNextNumber(IDbCommand command, Guid manProcId, IDbTransaction transaction)
		{
			DbAdapterHelper.AddValueParameter(command, StringTable.LocalText649(), manProcId);
			command.Transaction = transaction;
			return ToNextNumber(command.ExecuteScalar());
		}

		/// <summary>
		/// Turns a maximum into the next number: DBNull gives 1 and 7 gives 8. The checked add
		/// throws on overflow at long.MaxValue, and that or any conversion failure is caught and
		/// also yields 1.
		/// </summary>
		private static long ToNextNumber(object value)
		{
			try
			{
				if (Information.IsDBNull(value))
					return 1L;
				return checked(Conversions.ToLong(value) + 1L);
			}
			catch (Exception)
			{
				return 1L;
			}
		}

		/// <summary>
		/// Returns the contact's existing number when it has one, otherwise the next free one,
		/// using the same queue routing as GetCountByType.
		/// </summary>
		public static long GetNextCountByType(Guid manProcId, Guid contactId, int queue, IDbTransaction transaction = null)
		{
			bool outOfRegister = queue >= 41 && queue <= 44;
			bool priorQuota = queue == 50;
			long number;
			if (outOfRegister)
				number = GetCountOrFallbackC(manProcId, contactId, transaction);
			else if (priorQuota)
				number = GetCountOrFallbackD(manProcId, contactId, transaction);
			else
				number = GetCountOrFallbackB(manProcId, contactId, transaction);
			return number;
		}

		/// <summary>
		/// Example: if the contact holds number 5, 5 is returned. If the lookup gives 0 and the
		/// highest number is 12, the result is 13.
		/// </summary>
		public static long GetCountOrFallbackB(Guid manProcId, Guid contactId, IDbTransaction transaction = null)
		{
			long number = GetCountByOwner(manProcId, contactId, transaction);
			if (number > 0L)
				return number;
			return GetCountB(manProcId, transaction);
		}

		public static long GetCountOrFallbackC(Guid manProcId, Guid contactId, IDbTransaction transaction = null)
		{
			long number = GetCountByOwnerB(manProcId, contactId, transaction);
			if (number > 0L)
				return number;
			return GetCountC(manProcId, transaction);
		}

		public static long GetCountOrFallbackD(Guid manProcId, Guid contactId, IDbTransaction transaction = null)
		{
			long number = GetCountByOwnerC(manProcId, contactId, transaction);
			if (number > 0L)
				return number;
			return GetCountD(manProcId, transaction);
		}

		/// <summary>
		/// Building variant: the existing number from GetCountByThreeKeys, otherwise GetCountE.
		/// </summary>
		public static long GetCountOrFallbackE(Guid manProcId, Guid contactId, Guid buildingId, IDbTransaction transaction = null)
		{
			long number = GetCountByThreeKeys(manProcId, contactId, buildingId, transaction);
			if (number > 0L)
				return number;
			return GetCountE(manProcId, buildingId, transaction);
		}

		/// <summary>
		/// Next number within a line, queue and part. A non-empty buildingId appends the building
		/// clause to the command text and binds the building parameter. Guid.Empty, the default,
		/// leaves both out.
		/// </summary>
		public static long GetNextNumber(Guid lineId, byte queue, byte part, Guid buildingId = default(Guid), IDbTransaction transaction = null)
		{
			var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
			try
			{
				bool hasBuilding = buildingId != Guid.Empty;
				if (hasBuilding)
					adapter.SelectNextNumberLineCommand.CommandText += StringTable.BuildingFilterClause();
				if (transaction != null)
					adapter.SelectNextNumberLineCommand.Transaction = transaction;
				DbAdapterHelper.AddValueParameter(adapter.SelectNextNumberLineCommand, StringTable.LineIdParameter(), lineId);
				DbAdapterHelper.AddValueParameter(adapter.SelectNextNumberLineCommand, StringTable.QueueParameter(), RecordHelper.ToDbValue(queue));
				DbAdapterHelper.AddValueParameter(adapter.SelectNextNumberLineCommand, StringTable.PartParameter(), RecordHelper.ToDbValue(part));
				if (hasBuilding)
					DbAdapterHelper.AddValueParameter(adapter.SelectNextNumberLineCommand, StringTable.BuildingIdParameter(), buildingId);

				object value = adapter.SelectNextNumberLineCommand.ExecuteScalar();
				// Same conversion as ToNextNumber, inlined: DBNull or any failure gives 1,
				// otherwise the value plus one.
				try
				{
					if (Information.IsDBNull(value))
						return 1L;
					return checked(Conversions.ToLong(value) + 1L);
				}
				catch (Exception)
				{
					return 1L;
				}
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.NextLineNumberError(), ex);
			}
		}

		/// <summary>
		/// Reports whether the first entry of dataSet may be removed, by looking for linked entries
		/// with includeAll true. An empty table counts as deletable, and only Entries[0] is
		/// checked. When removal is blocked, message receives the matching text.
		/// </summary>
		public static bool CanDelete(CreditorRegistryDataSet dataSet, IDbTransaction transaction, ref string message)
		{
			message = string.Empty;
			if (dataSet.Entries.RowCount == 0)
				return true;

			CreditorRow entry = dataSet.Entries[0];
			var linked = new CreditorRegistryDataSet();
			// Entries whose queue passes IsCodeOneHundred are checked by building. All others are
			// checked by queue, part and contact.
			if (AmountQueries.IsCodeOneHundred(entry.Queue))
			{
				LinkEntries(entry.RecordId, entry.ContactId, entry.BuildingId, linked, true, transaction);
				if (linked.Entries.RowCount > 0)
				{
					message = StringTable.DeleteBlockedByBuildingMessage();
					return false;
				}
				return true;
			}

			LinkEntriesByType(entry.RecordId, entry.Queue, entry.Part, entry.ContactId, linked, true, transaction);
			if (linked.Entries.RowCount > 0)
			{
				message = StringTable.DeleteBlockedMessage();
				return false;
			}
			return true;
		}

		/// <summary>
		/// Wraps SaveEntryInTransaction in its own ReadCommitted transaction, committing on success
		/// and rolling back on failure. The transaction variable starts null, so a failing
		/// BeginTransaction skips the rollback.
		/// </summary>
		public static Guid SaveEntry(CreditorRow entry, CreditorRow original, bool copy, CreditorRegistryDataSet dataSet)
		{
			IDbTransaction transaction = null;
			try
			{
				transaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				Guid id = SaveEntryInTransaction(entry, original, copy, dataSet, transaction);
				transaction.Commit();
				return id;
			}
			catch (Exception ex)
			{
				if (transaction != null)
					transaction.Rollback();
				throw new DataAccessException(StringTable.SaveEntryError(), ex);
			}
		}

		/// <summary>
		/// Saves an edited entry; if its contact changed, it must first pass CanDelete against
		/// dataSet. A non-root entry, or any entry when copy is false, is updated in place and
		/// Guid.Empty is returned. A root entry with copy true is cloned into a new root whose Id
		/// is returned.
		/// </summary>
		public static Guid SaveEntryInTransaction(CreditorRow entry, CreditorRow original, bool copy, CreditorRegistryDataSet dataSet, IDbTransaction transaction)
		{
			var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
			var claimAdapter = new ClaimDataAccess(ref DbConnectionManager.Connection);
			try
			{
				adapter.Transaction = transaction;
				adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
				string message = string.Empty;
				// CanDelete is evaluated only when the contact differs from the original. Its
				// message becomes the exception text, which the catch below wraps.
				if (entry.ContactId != original.ContactId && !CanDelete(dataSet, adapter.Transaction, ref message))
					throw new Exception(message);

				Guid newId = Guid.Empty;
				if (entry.Id != entry.SessionId || !copy)
				{
					// A root entry saved without copying loses its decision fields before the
					// update.
					if (entry.Id == entry.SessionId)
						ClearDecisionFields(entry);
					// Only the Modified rows of the whole data set are sent through the update
					// command.
					adapter.DataAdapter.Update(dataSet.GetChanges(DataRowState.Modified));
				}
				else
				{
					// The copy path runs the select, insert, root-flag update and claim update
					// commands, so all four are enlisted in the one transaction.
					adapter.DataAdapter.SelectCommand.Transaction = adapter.Transaction;
					adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
					adapter.UpdateIsRootCommand.Transaction = adapter.Transaction;
					claimAdapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;

					// The copy goes into the data set that owns original, which may not be
					// dataSet.
					var targetSet = (CreditorRegistryDataSet)original.Table.DataSet;
					CreditorRow copyRow = CreateEntry(targetSet);
					// ItemArray copies every value, including the source Id, so the fresh Guid has
					// to be assigned afterwards.
					copyRow.ItemArray = entry.ItemArray;
					copyRow.Id = Guid.NewGuid();
					targetSet.Entries.AddRow(copyRow);
					// The copy starts with its decision fields, Value8, Column19, Column15 and
					// IsPreferred cleared. RelinkChain later writes the source's values for these
					// onto the former root instead.
					ClearDecisionFields(copyRow);
					copyRow.SetValue8Null();
					copyRow.SetColumn19Null();
					copyRow.SetColumn15Null();
					copyRow.IsPreferred = false;
					InsertCopiedEntry(copyRow, adapter, targetSet, entry, claimAdapter);
					newId = copyRow.Id;
				}
				return newId;
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.SaveEntryError(), ex);
			}
		}

		/// <summary>
		/// Nulls Value9 through Value14, the fields RelinkChain carries over when a root is copied.
		/// </summary>
		private static void ClearDecisionFields(CreditorRow entry)
		{
			entry.SetValue9Null();
			entry.SetValue10Null();
			entry.SetValue11Null();
			entry.SetValue12Null();
			entry.SetValue13Null();
			entry.SetValue14Null();
		}

		/// <summary>
		/// Links the new row back to source through TraceId, or nulls that link when source has an
		/// empty Id, and nulls Value17 and Value15. It then inserts the Added rows of dataSet, runs
		/// UpdateIsRootCommand, and relinks the former chain.
		/// </summary>
		private static void InsertCopiedEntry(CreditorRow row, ClaimRegistryDataAccess adapter, CreditorRegistryDataSet dataSet, CreditorRow source, ClaimDataAccess claimAdapter)
		{
			if (source.Id == Guid.Empty)
				row.SetValue16Null();
			else
				row.TraceId = source.Id;
			row.SetValue17Null();
			row.SetValue15Null();
			// Every Added row of the data set is inserted here, not only the copy.
			adapter.DataAdapter.Update(dataSet.GetChanges(DataRowState.Added));
			adapter.UpdateIsRootCommand.ExecuteNonQuery();
			// Relinking is skipped when there is no source row to walk from.
			if (source.Id != Guid.Empty)
				RelinkChain(row.Id, source, adapter, claimAdapter);
		}

		/// <summary>
		/// Returns the Guid in the first column of each row read by the adapter's count-by-id
		/// query, in read order. No rows gives an empty list.
		/// </summary>
		public static List<Guid> GetIdList(Guid id, IDbTransaction transaction = null)
		{
			var ids = new List<Guid>();
			try
			{
				var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
				IDbCommand command = adapter.BuildSelectCountByIdQuery(id);
				command.Transaction = transaction;
				using (IDataReader reader = command.ExecuteReader())
				{
					while (reader.Read())
						ids.Add(reader.GetGuid(0));
				}
				return ids;
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.LoadIdListError(), ex);
			}
		}

		/// <summary>
		/// Clears links for every id returned by GetIdList, running
		/// UpdatePrevNextRootBuildingIdToNull once per id in the given transaction. The id list is
		/// read before the try, so GetIdList's own error message surfaces unchanged.
		/// </summary>
		public static void DeleteIds(Guid id, IDbTransaction transaction)
		{
			List<Guid> ids = GetIdList(id, transaction);
			try
			{
				IDbCommand command = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection).UpdatePrevNextRootBuildingIdToNull;
				command.Transaction = transaction;
				// The command is prepared once and reused, with only the Id parameter's value
				// changing on each pass. It must already hold a parameter with that name.
				command.Prepare();
				// The using block disposes the command after the loop, even on failure.
				using (command)
				{
					foreach (Guid itemId in ids)
					{
						((IDbDataParameter)command.Parameters[StringTable.IdParameter()]).Value = itemId;
						command.ExecuteNonQuery();
					}
				}
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.ClearLinksError(), ex);
			}
		}

		/// <summary>
		/// Walks the former chain from source, following TraceId until it is null, and sets each
		/// row's SessionId to the new root before saving it. The first row visited, which is source
		/// itself, also gets a ParentId pointing at the new root and takes over source's in-memory
		/// field values. Unless it is preferred, it also hands its claims to the new root.
		/// </summary>
		private static void RelinkChain(Guid newRootId, CreditorRow source, ClaimRegistryDataAccess adapter, ClaimDataAccess claimAdapter)
		{
			Guid currentId = source.Id;
			int step = 0;
			while (currentId != Guid.Empty)
			{
				var dataSet = new CreditorRegistryDataSet();
				// The adapter's select command is reused on every pass, so its parameters are
				// cleared before the current Id is bound.
				adapter.DataAdapter.SelectCommand.Parameters.Clear();
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.IdParameter(), RecordHelper.ToDbValue(currentId));
				adapter.DataAdapter.Fill(dataSet);

				// Each id in the chain must resolve to a row; a missing one throws at the index.
				CreditorRow row = dataSet.Entries[0];
				row.SessionId = newRootId;
				// step is 0 only for source's own row.
				if (step == 0)
				{
					row.ParentId = newRootId;
					if (!source.IsValue8Null())
						row.Value8 = source.Value8;
					if (!source.IsColumn19Null())
						row.CreatedDate = source.CreatedDate;
					if (!source.IsColumn15Null())
						row.Signature = source.Signature;
					row.IsPreferred = source.IsPreferred;
					if (!source.IsValue9Null())
						row.Value9 = source.Value9;
					if (!source.IsValue10Null())
						row.Value10 = source.Value10;
					if (!source.IsValue11Null())
						row.Value11 = source.Value11;
					if (!source.IsValue12Null())
						row.Reference = source.Reference;
					if (!source.IsValue13Null())
						row.Remarks = source.Remarks;
					if (!source.IsValue14Null())
						row.Region = source.Region;
					// Claims move only when the row is not preferred, and IsPreferred was just
					// copied from source.
					if (!row.IsPreferred)
						ReassignClaims(row.Id, newRootId, claimAdapter, adapter.Transaction);
				}

				// The fresh data set holds only this row, so at most this row is sent.
				adapter.DataAdapter.Update(dataSet.GetChanges(DataRowState.Modified));
				// A null TraceId, tested through Value16, ends the walk.
				if (row.IsValue16Null())
					currentId = Guid.Empty;
				else
					currentId = row.TraceId;
				step++;
			}
		}

		/// <summary>
		/// Loads the claims owned by entryId in the transaction, points each one at newEntryId, and
		/// updates them. With no claims nothing is written.
		/// </summary>
		private static void ReassignClaims(Guid entryId, Guid newEntryId, ClaimDataAccess claimAdapter, IDbTransaction transaction)
		{
			var dataSet = new CreditorRegistryDataSet();
			AmountQueries.LoadByOwner(entryId, dataSet, transaction);
			if (dataSet.Claims.RowCount > 0)
			{
				foreach (CreditorRegistryRow claim in dataSet.Claims)
					claim.CreditorId = newEntryId;
				claimAdapter.DataAdapter.Update(dataSet.GetChanges(DataRowState.Modified));
			}
		}

		/// <summary>
		/// Deletes each entry and returns true if at least one was processed, or false for an empty
		/// sequence. Without a caller transaction, each entry gets its own transaction that is
		/// committed right after it, so earlier entries stay deleted if a later one fails. The two
		/// decimal references accumulate building-claim totals across root deletions.
		/// </summary>
		public static bool SaveEntriesWithTotals(IEnumerable<CreditorRow> entries, bool isThirdQueue, [Optional, DefaultParameterValue(null)] IDbTransaction transaction, [Optional, DefaultParameterValue(false)] bool keepLinks, [Optional, DecimalConstant(0, 0, 0u, 0u, 0u)] ref decimal deletedBuildingClaimSum, [Optional, DecimalConstant(0, 0, 0u, 0u, 0u)] ref decimal deletedBuildingClaimSumRest)
		{
			bool deleted = false;
			var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
			var claimAdapter = new ClaimDataAccess(ref DbConnectionManager.Connection);
			try
			{
				foreach (CreditorRow entry in entries)
				{
					// With a caller transaction the same one is reused for every entry and is
					// never committed here.
					if (transaction != null)
						adapter.Transaction = transaction;
					else
						adapter.Transaction = adapter.Connection.BeginTransaction();

					((AdapterBase)adapter).DeleteCommand.Transaction = adapter.Transaction;
					((AdapterBase)adapter).UpdateCommand.Transaction = adapter.Transaction;
					claimAdapter.DeleteClaimCommand.Transaction = adapter.Transaction;

					// A root entry, whose SessionId equals its Id, is removed together with its
					// building claims and chain links through DeleteRootEntry.
					if (entry.SessionId == entry.Id)
					{
						DeleteRootEntry(adapter, claimAdapter, isThirdQueue, entry, adapter.Transaction, keepLinks, ref deletedBuildingClaimSum, ref deletedBuildingClaimSumRest);
					}
					else
					{
						// A non-root entry is unlinked from both neighbours before deletion.
						// Example: in a chain A, B, C where B has TraceId A and ParentId C, A
						// receives ParentId C, C receives TraceId A, and then B is deleted.
						CreditorRegistryDataSet neighbour;
						if (!entry.IsValue16Null())
						{
							neighbour = new CreditorRegistryDataSet();
							LoadDataSetInTransaction(entry.TraceId, neighbour, adapter.Transaction);
							// When the entry has no ParentId, the previous row's ParentId is
							// nulled, which makes that row the end of the chain.
							if (entry.IsValue17Null())
								neighbour.Entries[0].SetValue17Null();
							else
								neighbour.Entries[0].ParentId = entry.ParentId;
							adapter.DataAdapter.Update(neighbour.GetChanges(DataRowState.Modified));
						}
						if (!entry.IsValue17Null())
						{
							neighbour = new CreditorRegistryDataSet();
							LoadDataSetInTransaction(entry.ParentId, neighbour, adapter.Transaction);
							// When the entry has no TraceId, the next row's TraceId is nulled.
							if (entry.IsValue16Null())
								neighbour.Entries[0].SetValue16Null();
							else
								neighbour.Entries[0].TraceId = entry.TraceId;
							adapter.DataAdapter.Update(neighbour.GetChanges(DataRowState.Modified));
						}
						DeleteEntryRow(adapter, claimAdapter, isThirdQueue, entry.Id);
					}

					deleted = true;
					if (transaction == null)
						adapter.Transaction.Commit();
				}
			}
			catch (Exception ex)
			{
				// Only a transaction begun here is rolled back; a caller's transaction is left for
				// the caller.
				if (adapter.Transaction != null && transaction == null)
					adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.DeleteEntriesError(), ex);
			}
			return deleted;
		}

		/// <summary>
		/// Deletes a root entry in three steps. Its building claims are removed first, adding the
		/// deleted sums to the references. Then, unless keepLinks is set and only when the root has
		/// a TraceId, links under the root's SessionId are nulled and DeleteArchByRootId runs for
		/// that root id. Finally the entry row itself is deleted.
		/// </summary>
		private static void DeleteRootEntry(ClaimRegistryDataAccess adapter, ClaimDataAccess claimAdapter, bool isThirdQueue, CreditorRow entry, IDbTransaction transaction, [Optional, DefaultParameterValue(false)] bool keepLinks, [Optional, DecimalConstant(0, 0, 0u, 0u, 0u)] ref decimal deletedBuildingClaimSum, [Optional, DecimalConstant(0, 0, 0u, 0u, 0u)] ref decimal deletedBuildingClaimSumRest)
		{
			AmountQueries.DeleteBuildingClaims(entry.Id, isThirdQueue, transaction, ref deletedBuildingClaimSum, ref deletedBuildingClaimSumRest);
			if (!keepLinks)
			{
				((AdapterBase)adapter).DeleteCommand.Transaction = transaction;
				if (!entry.IsValue16Null())
				{
					adapter.UpdatePrevNextToNullForAllCommand.Transaction = adapter.Transaction;
					// LateSetComplex uses Visual Basic late binding to assign the member named by
					// StringTable.ParameterValueMember() on the root-id parameter.
					NewLateBinding.LateSetComplex(adapter.UpdatePrevNextToNullForAllCommand.Parameters[StringTable.RootIdParameter()], null, StringTable.ParameterValueMember(), new object[] { RecordHelper.ToDbValue(entry.SessionId) }, null, null, false, true);
					adapter.UpdatePrevNextToNullForAllCommand.ExecuteNonQuery();
					adapter.DeleteArchByRootId.Transaction = adapter.Transaction;
					NewLateBinding.LateSetComplex(adapter.DeleteArchByRootId.Parameters[StringTable.RootIdParameter()], null, StringTable.ParameterValueMember(), new object[] { RecordHelper.ToDbValue(entry.SessionId) }, null, null, false, true);
					adapter.DeleteArchByRootId.ExecuteNonQuery();
				}
			}
			((AdapterBase)adapter).DeleteCommand.Transaction = transaction;
			// The claim delete command is enlisted here because DeleteEntryRow may run it.
			claimAdapter.DeleteClaimCommand.Transaction = transaction;
			DeleteEntryRow(adapter, claimAdapter, isThirdQueue, entry.Id);
		}

		/// <summary>
		/// Deletes each root entry returned by SelectWithNoClaimCommand through DeleteRootEntry,
		/// then runs DeleteWithNoClaimCommand, all in the caller's transaction. There is no try
		/// block, so failures propagate without a DataAccessException wrapper.
		/// </summary>
		public static void ProcessAll(IDbTransaction transaction)
		{
			var dataSet = new CreditorRegistryDataSet();
			var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
			var claimAdapter = new ClaimDataAccess(ref DbConnectionManager.Connection);
			adapter.Transaction = transaction;
			claimAdapter.Transaction = transaction;
			adapter.DataAdapter.SelectCommand = adapter.SelectWithNoClaimCommand;
			adapter.DataAdapter.SelectCommand.Transaction = transaction;
			adapter.DataAdapter.Fill(dataSet);

			foreach (CreditorRow entry in dataSet.Entries)
			{
				// Non-root rows are skipped in this loop.
				if (entry.SessionId == entry.Id)
				{
					// The deleted sums are collected into locals and then discarded.
					decimal deletedSum = default(decimal);
					decimal deletedSumRest = default(decimal);
					// Queue 3 makes DeleteEntryRow use the claim delete command; any other queue
					// uses the registry delete command.
					DeleteRootEntry(adapter, claimAdapter, entry.Queue == 3, entry, transaction, false, ref deletedSum, ref deletedSumRest);
				}
			}

			adapter.DeleteWithNoClaimCommand.Transaction = transaction;
			adapter.DeleteWithNoClaimCommand.ExecuteNonQuery();
		}

		/// <summary>
		/// Runs exactly one delete for id: the claim adapter's DeleteClaimCommand when isThirdQueue
		/// is true, otherwise the registry adapter's DeleteCommand as seen through AdapterBase. The
		/// caller must have enlisted the commands already.
		/// </summary>
		private static void DeleteEntryRow(ClaimRegistryDataAccess adapter, ClaimDataAccess claimAdapter, bool isThirdQueue, Guid id)
		{
			if (isThirdQueue)
			{
				NewLateBinding.LateSetComplex(claimAdapter.DeleteClaimCommand.Parameters[StringTable.IdParameter()], null, StringTable.ParameterValueMember(), new object[] { RecordHelper.ToDbValue(id) }, null, null, false, true);
				claimAdapter.DeleteClaimCommand.ExecuteNonQuery();
				return;
			}
			NewLateBinding.LateSetComplex(((AdapterBase)adapter).DeleteCommand.Parameters[StringTable.IdParameter()], null, StringTable.ParameterValueMember(), new object[] { RecordHelper.ToDbValue(id) }, null, null, false, true);
			((AdapterBase)adapter).DeleteCommand.ExecuteNonQuery();
		}

		/// <summary>
		/// Returns the row that TraceId points at, loaded in its own short transaction, or null
		/// when TraceId is null. A dangling TraceId throws at the index.
		/// </summary>
		public static CreditorRow GetParentEntry(CreditorRow entry)
		{
			if (entry.IsValue16Null())
				return null;
			var dataSet = new CreditorRegistryDataSet();
			LoadDataSetInTransaction(entry.TraceId, dataSet, null);
			return dataSet.Entries[0];
		}

		/// <summary>
		/// Mirror of GetParentEntry that follows ParentId instead.
		/// </summary>
		public static CreditorRow GetNextEntry(CreditorRow entry)
		{
			if (entry.IsValue17Null())
				return null;
			var dataSet = new CreditorRegistryDataSet();
			LoadDataSetInTransaction(entry.ParentId, dataSet, null);
			return dataSet.Entries[0];
		}

		/// <summary>
		/// Returns the date part of DateIn, taken from the entry itself when own is true and from
		/// the row before it otherwise. A missing row or a null DateIn gives DateTime.MinValue.
		/// </summary>
		public static DateTime GetStartDate(CreditorRow entry, bool own)
		{
			if (own)
			{
				if (entry.IsValue6Null())
					return DateTime.MinValue;
				return entry.DateIn.Date;
			}

			CreditorRow parent = GetParentEntry(entry);
			if (parent == null || parent.IsValue6Null())
				return DateTime.MinValue;
			return parent.DateIn.Date;
		}

		/// <summary>
		/// Returns the next row's full DateIn, including its time, unlike GetStartDate, which
		/// strips the time. No next row or a null DateIn gives DateTime.MaxValue.
		/// </summary>
		public static DateTime GetEndDate(CreditorRow entry)
		{
			CreditorRow next = GetNextEntry(entry);
			if (next == null || next.IsValue6Null())
				return DateTime.MaxValue;
			return next.DateIn;
		}

		/// <summary>
		/// Builds a display label from Value8, with Signature prepended when the entry is
		/// preferred. It then joins one fragment for each claim of this entry whose StatusCode and
		/// Priority match the arguments. A claim with a non-null Column38 adds a linked fragment;
		/// otherwise a verified claim with a non-null Column45 adds a group fragment.
		/// </summary>
		public static string BuildLabel(CreditorRow entry, CreditorRegistryDataSet dataSet, string unusedFirst, string unusedSecond, byte statusCode, byte priority)
		{
			string label = string.Empty;
			if (!entry.IsValue8Null())
				label = entry.Value8;

			IEnumerable<CreditorRegistryRow> claims;
			// A null dataSet leaves no claims, so the label is just Value8 with any Signature
			// prefix.
			if (dataSet != null)
				claims = dataSet.Claims.Where(claim => claim.CreditorId == entry.Id);
			else
				claims = new List<CreditorRegistryRow>();

			// Signature is concatenated directly before the Value8 text, with no separator.
			if (entry.IsPreferred)
				label = entry.Signature + label;

			Guid contactId = entry.ContactId;
			foreach (CreditorRegistryRow claim in claims)
			{
				if (claim.StatusCode == statusCode && claim.Priority == priority)
				{
					if (!claim.IsColumn38Null())
						label = JoinWithSeparator(label, FormatLinkedClaim(dataSet, contactId, claim.AgentId, claim.City2, entry));
					else if (claim.IsVerified && !claim.IsColumn45Null())
						label = JoinWithSeparator(label, FormatGroupClaim(dataSet, contactId, claim.SupplierId, claim.City2, entry));
				}
			}
			return label;
		}

		/// <summary>
		/// Produces a fragment only when another contact holds a claim whose Identifier equals
		/// agentId; otherwise the result is empty. The fragment formats entry.Number with a group
		/// extracted from text, using the second pattern for queue 100 and the first otherwise.
		/// </summary>
		private static string FormatLinkedClaim(CreditorRegistryDataSet dataSet, Guid contactId, Guid agentId, string text, CreditorRow entry)
		{
			if (dataSet.Claims.Where(claim => claim.Identifier == agentId && claim.ContactId != contactId).ToList().Count > 0)
			{
				if (entry.Queue == 100)
					return string.Format(StringTable.LinkedClaimFormat(), entry.Number, ExtractSecondGroup(text));
				return string.Format(StringTable.LinkedClaimFormat(), entry.Number, ExtractFirstGroup(text));
			}
			return string.Empty;
		}

		/// <summary>
		/// Produces a fragment only when three conditions hold. There must be as many member claims
		/// (Column45 set, SupplierId equal to groupId) as group claims (Column47 set, ClassId equal
		/// to groupId). contactId must not be among the group claims' contacts, and exactly one
		/// group claim must have a contact that is not a member contact. Example: zero group claims
		/// gives an empty string.
		/// </summary>
		private static string FormatGroupClaim(CreditorRegistryDataSet dataSet, Guid contactId, Guid groupId, string text, CreditorRow entry)
		{
			List<CreditorRegistryRow> groupClaims = dataSet.Claims.Where(claim => !claim.IsColumn47Null() && claim.ClassId == groupId).ToList();
			if (groupClaims.Count > 0)
			{
				List<CreditorRegistryRow> memberClaims = dataSet.Claims.Where(claim => !claim.IsColumn45Null() && claim.SupplierId == groupId).ToList();
				List<Guid> memberContacts = memberClaims.Select(claim => claim.ContactId).ToList();
				if (memberClaims.Count == groupClaims.Count
					&& !groupClaims.Select(claim => claim.ContactId).Contains(contactId)
					&& groupClaims.Where(claim => !memberContacts.Contains(claim.ContactId)).ToList().Count == 1)
				{
					if (entry.Queue == 100)
						return string.Format(StringTable.LinkedClaimFormat(), entry.Number, ExtractSecondGroup(text));
					return string.Format(StringTable.LinkedClaimFormat(), entry.Number, ExtractFirstGroup(text));
				}
			}
			return string.Empty;
		}

		/// <summary>
		/// Returns the trimmed value of the named group in StringTable.FirstGroupPattern(). When
		/// the pattern does not match, the group value is empty, so the result is an empty string.
		/// The Regex is built on every call.
		/// </summary>
		public static string ExtractFirstGroup(string text)
		{
			var regex = new Regex(StringTable.FirstGroupPattern());
			return regex.Match(text).Groups[StringTable.GroupName()].Value.Trim();
		}

		/// <summary>
		/// Same as ExtractFirstGroup, but with the second pattern.
		/// </summary>
		public static string ExtractSecondGroup(string text)
		{
			var regex = new Regex(StringTable.SecondGroupPattern());
			return regex.Match(text).Groups[StringTable.GroupName()].Value.Trim();
		}

		/// <summary>
		/// A null or empty first returns second unchanged; otherwise both are combined through
		/// StringTable.JoinFormat().
		/// </summary>
		public static string JoinWithSeparator(string first, string second)
		{
			if (string.IsNullOrEmpty(first))
				return second;
			return string.Format(StringTable.JoinFormat(), first, second);
		}

		/// <summary>
		/// Assigns a Rank to each entry from its related claims and removes some entries from the
		/// table depending on format. Non-root entries that are not preferred, and entries without
		/// related claims, get Rank 3. Otherwise, an active claim with a null Ordinal and a Rank
		/// other than 1 gives 0. Only inactive claims give 1, only active claims that all have an
		/// Ordinal give 2, and anything else gives 4.
		/// </summary>
		private static void ApplyEntryStatuses(Guid manProcId, CreditorRegistryDataSet dataSet, ExportFormat format = ExportFormat.Csv)
		{
			// An empty table returns at once, before any claims are loaded.
			if (dataSet.Entries.RowCount == 0)
				return;

			// Claims already in dataSet are used as they are; the procedure's claims are loaded
			// only when dataSet holds none.
			CreditorRegistryDataSet source = dataSet.Claims.Any() ? dataSet : AmountQueries.LoadByIdFiltered(manProcId, false, null);
			// ReportBuilder.ExcludeLinks filters the claim list used for ranking, while the group
			// member lookup below still reads source.Claims unfiltered.
			List<CreditorRegistryRow> claims = ReportBuilder.ExcludeLinks(source.Claims.ToList()).ToList();
			List<Guid> groupIds = claims.Where(claim => claim.Priority == 3 && !claim.IsColumn45Null()).Select(claim => claim.SupplierId).ToList();
			List<CreditorRegistryRow> groupMembers = source.Claims.Where(claim => !claim.IsColumn45Null() && groupIds.Contains(claim.SupplierId)).ToList();

			var linkedGroups = new Dictionary<Guid, List<Guid>>();
			foreach (IGrouping<Guid, Guid> group in groupMembers.GroupBy(claim => claim.CreditorId, claim => claim.SupplierId))
			{
				var links = new List<Guid>();
				links.AddRange(group);
				linkedGroups.Add(group.Key, links);
			}

			var rowsToRemove = new List<CreditorRow>();
			foreach (CreditorRow entry in dataSet.Entries)
			{
				if (entry.SessionId != entry.Id && !entry.IsPreferred)
				{
					entry.Rank = 3;
					// This compares against the enum's zero value, so for any other format these
					// entries are removed.
					if (format != 0)
						rowsToRemove.Add(entry);
					continue;
				}

				Guid entryId = entry.Id;
				List<CreditorRegistryRow> related;
				// Active entries relate to their own claims with a non-null Group plus claims
				// reached through linked groups. Inactive entries relate only to their own claims
				// with a null Group.
				if (entry.IsActive)
				{
					related = claims.Where(claim => claim.CreditorId == entryId && !claim.IsGroupNull()).ToList();
					if (linkedGroups.ContainsKey(entry.Id))
					{
						foreach (Guid linkId in linkedGroups[entry.Id])
						{
							related.AddRange(claims.Where(claim => !claim.IsGroupNull() && !claim.IsColumn45Null() && claim.ReferenceId3 == linkId && claim.CreditorId != entry.Id));
						}
					}
				}
				else
				{
					related = claims.Where(claim => claim.CreditorId == entryId && claim.IsGroupNull()).ToList();
				}

				if (related.Count == 0)
				{
					entry.Rank = 3;
					if (format != 0)
						rowsToRemove.Add(entry);
					continue;
				}

				bool hasOpenClaim = false;
				bool hasActive = false;
				bool hasInactive = false;
				bool allSettled = true;
				foreach (CreditorRegistryRow claim in related)
				{
					if (claim.IsActive)
					{
						hasActive = true;
						if (claim.IsOrdinalNull())
						{
							// The first such open claim sets Rank 0 and stops the scan, so the
							// other flags are then ignored.
							if (claim.Rank != 1)
							{
								entry.Rank = 0;
								hasOpenClaim = true;
								break;
							}
							// An active, unordered claim already at Rank 1 keeps the entry out of
							// Rank 2 without making it open.
							allSettled = false;
						}
					}
					else
					{
						hasInactive = true;
					}
				}

				if (!hasOpenClaim)
				{
					// Example: active claims that all have an Ordinal give 2. A single active
					// unordered claim at Rank 1 gives 4, and a mix of active and inactive claims
					// gives 4.
					if (!hasActive && hasInactive)
						entry.Rank = 1;
					else if (hasActive && !hasInactive && allSettled)
						entry.Rank = 2;
					else
						entry.Rank = 4;

					// Excel removes entries ranked 1, 2 or 4. Rank 0 entries stay in every format.
					if (format == ExportFormat.Excel)
						rowsToRemove.Add(entry);
				}
			}

			// Removal waits until after the loop, since changing Rows while enumerating Entries
			// throws. Rows.Remove detaches the rows outright, so GetChanges does not report them
			// as deletions.
			foreach (CreditorRow entry in rowsToRemove)
				dataSet.Entries.Rows.Remove(entry);
		}

		/// <summary>
		/// Recomputes the moved flag of entry id from its claims and writes it through
		/// UpdateIsMovedCommand only when it differs from currentMoved. Moved means no active
		/// unordered claim with a Rank other than 1, no inactive claim, and at least one claim at
		/// Rank 1. With no claims nothing is written.
		/// </summary>
		public static void DeleteIfChanged(Guid id, bool currentMoved, IDbTransaction transaction = null)
		{
			var dataSet = new CreditorRegistryDataSet();
			AmountQueries.LoadRecords(id, false, dataSet, false, false, DateTime.MinValue, false);
			bool moved = false;
			if (dataSet.Claims.RowCount > 0)
			{
				List<CreditorRegistryRow> claims = dataSet.Claims.ToList();
				// Example: claims that are all active with Rank 1 give true, and adding any
				// inactive claim gives false.
				if (!claims.Any(claim => claim.IsActive && claim.IsOrdinalNull() && claim.Rank != 1)
					&& !claims.Exists(claim => !claim.IsActive)
					&& claims.Exists(claim => claim.Rank == 1))
				{
					moved = true;
				}

				if (currentMoved != moved)
				{
					var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
					try
					{
						// Uses its own ReadCommitted transaction when none is given, and commits
						// or rolls it back here; a caller's transaction is left untouched.
						if (transaction == null)
							adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
						else
							adapter.Transaction = transaction;
						adapter.DataAdapter.UpdateCommand = adapter.UpdateIsMovedCommand;
						adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
						DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.IsMovedParameter(), RecordHelper.ToDbValue(moved));
						DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.IdParameter(), RecordHelper.ToDbValue(id));
						adapter.DataAdapter.UpdateCommand.ExecuteNonQuery();
						if (transaction == null)
							adapter.Transaction.Commit();
					}
					catch (Exception ex)
					{
						if (transaction == null)
							adapter.Transaction.Rollback();
						throw new DataAccessException(StringTable.UpdateIsMovedError(), ex);
					}
				}
			}
		}

		/// <summary>
		/// Collects distinct contacts for the claims returned by AmountQueries.LoadDailyEntries at
		/// the date. Each contact is loaded by its id in a separate query, and only the first row
		/// for each Id is kept.
		/// </summary>
		public static List<ContactRow> GetTypedItems(Guid manProcId, byte queue, DateTime date)
		{
			var dataSet = new CreditorRegistryDataSet();
			var contacts = new List<ContactRow>();
			AmountQueries.LoadDailyEntries(manProcId, 3, date, 0, 0, dataSet);
			foreach (CreditorRegistryRow claim in dataSet.Claims)
			{
				BankContactCollection loaded = AddressRepository.LoadByKey(claim.ContactId, null, null);
				if (loaded.Contacts.RowCount > 0)
				{
					ContactRow contact = loaded.Contacts[0];
					if (contacts.Where(item => item.Id == contact.Id).Count() == 0)
						contacts.Add(contact);
				}
			}
			return contacts;
		}

		/// <summary>
		/// Building counterpart of HasRecord, with the same DBNull and greater-than-zero rules.
		/// </summary>
		public static bool HasRecordB(Guid buildingId, IDbTransaction transaction = null)
		{
			var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
			try
			{
				if (transaction != null)
					adapter.SelectCountByBuildingCommand.Transaction = transaction;
				DbAdapterHelper.AddValueParameter(adapter.SelectCountByBuildingCommand, StringTable.BuildingIdParameter(), buildingId);
				object count = adapter.SelectCountByBuildingCommand.ExecuteScalar();
				if (Information.IsDBNull(count))
					return false;
				return Conversions.ToLong(count) > 0L;
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.CountError(), ex);
			}
		}

		/// <summary>
		/// Counts included rows for a building at a date; DBNull yields 0. Parameters are bound
		/// through DataAdapter.SelectCommand, which is the same command object executed as a scalar
		/// below.
		/// </summary>
		public static int GetIntAtDate(Guid buildingId, DateTime date, IDbTransaction transaction = null)
		{
			try
			{
				var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
				if (transaction != null)
					adapter.SelectCountIncludedForBuildingId.Transaction = transaction;
				adapter.DataAdapter.SelectCommand = adapter.SelectCountIncludedForBuildingId;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.BuildingIdParameter(), buildingId);
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.DateParameter(), date);
				object count = adapter.SelectCountIncludedForBuildingId.ExecuteScalar();
				if (Information.IsDBNull(count))
					return 0;
				return Conversions.ToInteger(count);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.CountIncludedError(), ex);
			}
		}

		/// <summary>
		/// Loads rows into a new BankContactCollection. The table mappings are reset to a single
		/// entry from the source table name to the target table name, so Fill writes the result
		/// under that target name, and Contacts is returned.
		/// </summary>
		public static ContactTable LoadMappedRows(Guid manProcId, DateTime date, byte part, byte queue)
		{
			try
			{
				var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
				adapter.DataAdapter.TableMappings.Clear();
				adapter.DataAdapter.TableMappings.Add(StringTable.SourceTableName(), StringTable.TargetTableName());
				var contacts = new BankContactCollection();
				adapter.DataAdapter.SelectCommand = adapter.SelectIncludedByQueuePartAndDate;
				// Each parameter here gets an explicit DbType, unlike most loaders in this class.
				DbAdapterHelper.AddParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(manProcId), DbType.Guid);
				DbAdapterHelper.AddParameter(adapter.DataAdapter.SelectCommand, StringTable.QueueParameter(), RecordHelper.ToDbValue(queue), DbType.Byte);
				DbAdapterHelper.AddParameter(adapter.DataAdapter.SelectCommand, StringTable.PartParameter(), RecordHelper.ToDbValue(part), DbType.Byte);
				DbAdapterHelper.AddParameter(adapter.DataAdapter.SelectCommand, StringTable.DateParameter(), date, DbType.DateTime);
				adapter.DataAdapter.Fill(contacts);
				return contacts.Contacts;
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.LoadIncludedError(), ex);
			}
		}

		/// <summary>
		/// Counts included rows for the procedure at the date, on the given connection or, when
		/// that is null, on the shared one. DBNull yields 0.
		/// </summary>
		public static int GetIntAtDateOnConnection(Guid manProcId, DateTime date, IDbConnection connection = null)
		{
			if (connection == null)
				connection = DbConnectionManager.Connection;
			try
			{
				var adapter = new ClaimRegistryDataAccess(ref connection);
				adapter.DataAdapter.SelectCommand = adapter.SelectCountIncludedThirdQueueByDate;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), manProcId);
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.DateParameter(), date);
				object count = adapter.SelectCountIncludedThirdQueueByDate.ExecuteScalar();
				if (Information.IsDBNull(count))
					return 0;
				return Conversions.ToInteger(count);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.CountIncludedThirdQueueError(), ex);
			}
		}

		/// <summary>
		/// Same shape as GetIntAtDateOnConnection, using the building-assembly count command.
		/// </summary>
		public static int GetIntAtDateOnConnectionB(Guid manProcId, DateTime date, IDbConnection connection = null)
		{
			if (connection == null)
				connection = DbConnectionManager.Connection;
			try
			{
				var adapter = new ClaimRegistryDataAccess(ref connection);
				adapter.DataAdapter.SelectCommand = adapter.SelectCountIncludedForBuildingAssembly;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), manProcId);
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.DateParameter(), date);
				object count = adapter.SelectCountIncludedForBuildingAssembly.ExecuteScalar();
				if (Information.IsDBNull(count))
					return 0;
				return Conversions.ToInteger(count);
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.CountIncludedAssemblyError(), ex);
			}
		}

		/// <summary>
		/// Fills an untyped DataSet, then imports each row into a new ContactTable, skipping rows
		/// whose Guid in the StringTable.LocalText698() column is already present, so the first row
		/// for each id wins.
		/// </summary>
		public static ContactTable LoadDataRows(Guid manProcId, DateTime date)
		{
			try
			{
				var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
				adapter.DataAdapter.TableMappings.Clear();
				adapter.DataAdapter.TableMappings.Add(StringTable.SourceTableName(), StringTable.TargetTableName());
				adapter.DataAdapter.SelectCommand = adapter.SelectIncludedBuildingByDate;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), manProcId);
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.DateParameter(), date);

				var contacts = new ContactTable();
				var rawData = new DataSet();
				adapter.DataAdapter.Fill(rawData);
				foreach (DataRow row in rawData.Tables[0].Rows)
				{
					// new Guid on the column's text throws for a DBNull or malformed value, and
					// the catch wraps that. Each check scans the rows imported so far, so cost
					// grows with the square of the row count.
					if (!contacts.Any(contact => contact.Id == new Guid(row[StringTable.LocalText698()].ToString())))
						contacts.ImportRow(row);
				}
				return contacts;
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.LoadIncludedBuildingsError(), ex);
			}
		}

		/// <summary>
		/// Writes NumberText, Number and DateIn of the entry, matched by its Id, through
		/// UpdateDateInAndNumberCommand. It uses a ReadCommitted transaction of its own when none
		/// is given.
		/// </summary>
		public static void UpdateEntry(CreditorRow entry, IDbTransaction transaction = null)
		{
			var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
			try
			{
				if (transaction == null)
					adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				else
					adapter.Transaction = transaction;
				adapter.DataAdapter.UpdateCommand = adapter.UpdateDateInAndNumberCommand;
				adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.NumberTextParameter(), RecordHelper.ToDbValue(entry.NumberText));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.NumberParameter(), RecordHelper.ToDbValue(entry.Number));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.DateInParameter(), RecordHelper.ToDbValue(entry.DateIn));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.IdParameter(), RecordHelper.ToDbValue(entry.Id));
				adapter.DataAdapter.UpdateCommand.ExecuteNonQuery();
				if (transaction == null)
					adapter.Transaction.Commit();
			}
			catch (Exception ex)
			{
				if (transaction == null)
					adapter.Transaction.Rollback();
				throw new DataAccessException(StringTable.UpdateDateInError(), ex);
			}
		}

		/// <summary>
		/// Returns a new data set of the entries not included in the queue that have claims for
		/// their contact, with each Amount summed from those claims. A claim counts only for the
		/// first entry that reaches it and is imported once.
		/// </summary>
		public static CreditorRegistryDataSet LoadWithItems(Guid manProcId, byte queue)
		{
			var loaded = new CreditorRegistryDataSet();
			var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
			try
			{
				adapter.DataAdapter.SelectCommand = adapter.SelectNotIncludedCreditorsInQueueCommand;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(manProcId));
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.QueueParameter(), RecordHelper.ToDbValue(queue));
				adapter.DataAdapter.Fill(loaded);

				List<CreditorRegistryRow> claims = AmountQueries.LoadDataSetByType(manProcId, queue).Claims.Cast<CreditorRegistryRow>().ToList();
				var result = new CreditorRegistryDataSet();
				foreach (CreditorRow entry in loaded.Entries)
				{
					Guid contactId = entry.ContactId;
					List<CreditorRegistryRow> ownClaims = claims.Where(claim => claim.ContactId == contactId).ToList();
					// Entries without claims for their contact are left out of the result.
					if (ownClaims.Count > 0)
					{
						entry.Amount = decimal.Zero;
						foreach (CreditorRegistryRow claim in ownClaims)
						{
							Guid claimId = claim.Identifier;
							// Example: two entries of one contact share claims of 40 and 60; the
							// first gets Amount 100, the second gets 0, and both entries are
							// imported.
							if (!result.Claims.Cast<CreditorRegistryRow>().Any(item => item.Identifier == claimId))
							{
								entry.Amount += claim.Fee2;
								result.Claims.ImportRow(claim);
							}
						}
						result.Entries.ImportRow(entry);
					}
				}
				return result;
			}
			catch (Exception ex)
			{
				throw new DataAccessException(StringTable.LoadNotIncludedError(), ex);
			}
		}

		/// <summary>
		/// Inserts the Added rows of Entries, in its own ReadCommitted transaction when none is
		/// given. With no added rows nothing is sent, but a transaction begun here is still
		/// committed.
		/// </summary>
		public static void InsertEntries(CreditorRegistryDataSet dataSet, IDbTransaction transaction = null)
		{
			var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
			try
			{
				if (transaction == null)
					adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				else
					adapter.Transaction = transaction;
				adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
				if (dataSet.Entries.GetChanges(DataRowState.Added) != null)
					DbAdapterHelper.UpdateTable(adapter.DataAdapter, dataSet.Entries.GetChanges(DataRowState.Added));
				if (transaction == null)
					adapter.Transaction.Commit();
			}
			catch (Exception ex)
			{
				// The null-conditional covers the case where BeginTransaction itself failed.
				if (transaction == null)
					adapter.Transaction?.Rollback();
				throw new DataAccessException(StringTable.InsertEntriesError(), ex);
			}
		}

		/// <summary>
		/// Sends Entries changes in three passes under one transaction: added rows, then modified
		/// rows, then deleted rows, each pass only when that state has rows.
		/// </summary>
		public static void SaveChanges(CreditorRegistryDataSet dataSet, IDbTransaction transaction = null)
		{
			var adapter = new ClaimRegistryDataAccess(ref DbConnectionManager.Connection);
			try
			{
				if (transaction == null)
					adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				else
					adapter.Transaction = transaction;
				adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
				adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
				adapter.DataAdapter.DeleteCommand.Transaction = adapter.Transaction;
				if (dataSet.Entries.GetChanges(DataRowState.Added) != null)
					DbAdapterHelper.UpdateTable(adapter.DataAdapter, dataSet.Entries.GetChanges(DataRowState.Added));
				if (dataSet.Entries.GetChanges(DataRowState.Modified) != null)
					DbAdapterHelper.UpdateTable(adapter.DataAdapter, dataSet.Entries.GetChanges(DataRowState.Modified));
				if (dataSet.Entries.GetChanges(DataRowState.Deleted) != null)
					DbAdapterHelper.UpdateTable(adapter.DataAdapter, dataSet.Entries.GetChanges(DataRowState.Deleted));
				if (transaction == null)
					adapter.Transaction.Commit();
			}
			catch (Exception ex)
			{
				if (transaction == null)
					adapter.Transaction?.Rollback();
				throw new DataAccessException(StringTable.SaveChangesError(), ex);
			}
		}
	}
}
