/*
 * Loads, filters, enriches and writes ItemDataSet2 rows through a GroupAdapter built on the shared
 * DbConnectionManager.Connection. The direct loaders set one of the adapter's commands as
 * SelectCommand, bind Guid parameters and fill a new data set. LoadFiltered and LoadNormalized
 * also pass their result through EnrichRows, which joins each row to ReportProvider links and
 * DataSync.RecordQueries categories and adds one extra row for each additional link. The search
 * methods call LoadFiltered(true), so each one queries the database, then narrow the rows in
 * memory with DataTable.Select. The write methods run one command each, in their own ReadCommitted
 * transaction or in one the caller supplies.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using AmaCore;
using App.Data;
using App.Data4;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataSync;
using Microsoft.VisualBasic.CompilerServices;

namespace DataAccess;

[ComVisible(true)]
public class RecordLoader
{
	public static ItemDataSet2 LoadByGuid(Guid id)
	{
		try
		{
			GroupAdapter adapter = new GroupAdapter(ref DbConnectionManager.Connection);
			ItemDataSet2 dataSet = new ItemDataSet2();
			adapter.DataAdapter.SelectCommand = adapter.SelectGroupCommand;
			DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.vC(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
			adapter.DataAdapter.Fill(dataSet);
			return dataSet;
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			throw new DataAccessException(StringTable.ajg(), ex);
		}
	}

	public static ItemDataSet2.EntryRow FindRowByGuid(Guid id)
	{
		try
		{
			// Runs a full LoadFiltered(true), enrichment included, and then filters in memory.
			// EnrichRows can add several rows per entry, so more than one row may match, and the
			// first row Select returns is used.
			DataRow[] array = LoadFiltered(true).A.Select(string.Format(StringTable.ajH(), id.ToString()));
			if (array.Length > 0)
			{
				return (ItemDataSet2.EntryRow)array[0];
			}
			// A missing row is reported by returning null, not by throwing.
			return null;
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			throw new DataAccessException(StringTable.ajg(), ex);
		}
	}

	public static ItemDataSet2 LoadByGuidPair(Guid firstId, Guid secondId)
	{
		try
		{
			GroupAdapter adapter = new GroupAdapter(ref DbConnectionManager.Connection);
			ItemDataSet2 dataSet = new ItemDataSet2();
			adapter.DataAdapter.SelectCommand = adapter.SelectChildrenCommand;
			DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.vC(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(firstId)));
			DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.VW(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(secondId)));
			adapter.DataAdapter.Fill(dataSet);
			return dataSet;
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			throw new DataAccessException(StringTable.ajg(), ex);
		}
	}

	public static ItemDataSet2 LoadByPrimaryKey(Guid id)
	{
		try
		{
			GroupAdapter adapter = new GroupAdapter(ref DbConnectionManager.Connection);
			ItemDataSet2 dataSet = new ItemDataSet2();
			adapter.DataAdapter.SelectCommand = adapter.InsertGroupCommand;
			// Unlike most loaders here, the Guid is bound directly, without going through
			// RecordHelper.ToDbValue.
			DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.ajh(), id);
			adapter.DataAdapter.Fill(dataSet);
			return dataSet;
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			throw new DataAccessException(StringTable.ajg(), ex);
		}
	}

	public static ItemDataSet2 LoadByParent(Guid parentId)
	{
		try
		{
			GroupAdapter adapter = new GroupAdapter(ref DbConnectionManager.Connection);
			ItemDataSet2 dataSet = new ItemDataSet2();
			adapter.DataAdapter.SelectCommand = adapter.UpdateGroupCommand;
			DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.VX(), parentId);
			adapter.DataAdapter.Fill(dataSet);
			return dataSet;
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			throw new DataAccessException(StringTable.ajg(), ex);
		}
	}

	public static ItemDataSet2 LoadAllRecords()
	{
		try
		{
			GroupAdapter adapter = new GroupAdapter(ref DbConnectionManager.Connection);
			ItemDataSet2 dataSet = new ItemDataSet2();
			adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
			adapter.DataAdapter.Fill(dataSet);
			return dataSet;
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			throw new DataAccessException(StringTable.ajI(), ex);
		}
	}

	public static ItemDataSet2 LoadFiltered(bool useAllGroups = true)
	{
		try
		{
			GroupAdapter adapter = new GroupAdapter(ref DbConnectionManager.Connection);
			ItemDataSet2 dataSet = new ItemDataSet2();
			// When useAllGroups is true, SelectAllGroupsCommand is used; when false,
			// SelectTreeCommand. The rows are enriched the same way in both cases.
			if (useAllGroups)
			{
				adapter.DataAdapter.SelectCommand = adapter.SelectAllGroupsCommand;
			}
			else
			{
				adapter.DataAdapter.SelectCommand = adapter.SelectTreeCommand;
			}
			adapter.DataAdapter.Fill(dataSet);
			// EnrichRows has to run after Fill, because it reads and rewrites the loaded rows and
			// appends copies for extra links.
			EnrichRows(dataSet);
			return dataSet;
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			throw new DataAccessException(StringTable.ajg(), ex);
		}
	}

	/// <summary>
	/// Search text has its quotes doubled before it is formatted into the filter expression.
	/// </summary>
	public static ItemDataSet2 LoadMatching(string searchText, bool flag = true)
	{
		searchText = EscapeFilterText(searchText);
		// Select errors in this method are not wrapped in DataAccessException. Failures inside
		// LoadFiltered already are.
		ItemDataSet2 allRows = LoadFiltered(true);
		ItemDataSet2 result = new ItemDataSet2();
		// The filter runs on the in-memory table, but its text depends on the connection kind: the
		// aji format for Npgsql and the ajj format for every other kind.
		if (DbConnectionManager.GetConnectionKind(DbConnectionManager.Connection) == DbConnectionManager.ConnectionKind.Npgsql)
		{
			if (flag)
			{
				result.Merge(allRows.A.Select(string.Format(StringTable.aji(), searchText)));
			}
			else
			{
				// When flag is false, the text filter is extended with ajJ and flag.ToString(),
				// which is "False". When flag is true, no flag clause is added.
				result.Merge(allRows.A.Select(string.Concat(string.Format(StringTable.aji(), searchText), StringTable.ajJ(), flag.ToString())));
			}
		}
		else if (flag)
		{
			result.Merge(allRows.A.Select(string.Format(StringTable.ajj(), searchText)));
		}
		else
		{
			result.Merge(allRows.A.Select(string.Concat(string.Format(StringTable.ajj(), searchText), StringTable.ajJ(), flag.ToString())));
		}
		return result;
	}

	public static ItemDataSet2 LoadNormalized()
	{
		try
		{
			GroupAdapter adapter = new GroupAdapter(ref DbConnectionManager.Connection);
			ItemDataSet2 dataSet = new ItemDataSet2();
			adapter.DataAdapter.SelectCommand = adapter.DeleteGroupCommand;
			adapter.DataAdapter.Fill(dataSet);
			EnrichRows(dataSet);
			return dataSet;
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			throw new DataAccessException(StringTable.ajg(), ex);
		}
	}

	public static ArrayList ListValues()
	{
		// The values come from enriched rows, so an entry with several links contributes its C
		// value once per row and values may repeat.
		ItemDataSet2 dataSet = LoadNormalized();
		ArrayList values = new ArrayList();
		foreach (ItemDataSet2.EntryRow row in dataSet.A.Rows)
		{
			values.Add(row.C);
		}
		return values;
	}

	public static void InsertPair(Guid firstId, Guid secondId)
	{
		GroupAdapter adapter = null;
		try
		{
			adapter = new GroupAdapter(ref DbConnectionManager.Connection);
			// The transaction is opened on the adapter's connection and committed here, so this
			// insert is a unit of work of its own.
			adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
			adapter.InsertCommand.Transaction = adapter.Transaction;
			DbAdapterHelper.AddValueParameter(adapter.InsertCommand, StringTable.vC(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(firstId)));
			DbAdapterHelper.AddValueParameter(adapter.InsertCommand, StringTable.ajh(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(secondId)));
			// The command runs directly instead of through DataAdapter.Update, with only the two
			// bound parameters.
			adapter.InsertCommand.ExecuteNonQuery();
			adapter.Transaction.Commit();
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			adapter.Transaction.Rollback();
			throw new DataAccessException(StringTable.ajK(), ex);
		}
	}

	public static void InsertPairInTransaction(Guid firstId, Guid secondId, IDbTransaction transaction)
	{
		try
		{
			GroupAdapter adapter = new GroupAdapter(ref DbConnectionManager.Connection);
			// The caller owns this transaction. Nothing is committed or rolled back here, so
			// several inserts and deletes can share one unit of work. The transaction must belong
			// to DbConnectionManager.Connection, the connection the adapter is built on.
			adapter.Transaction = transaction;
			adapter.InsertCommand.Transaction = adapter.Transaction;
			DbAdapterHelper.AddValueParameter(adapter.InsertCommand, StringTable.vC(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(firstId)));
			DbAdapterHelper.AddValueParameter(adapter.InsertCommand, StringTable.ajh(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(secondId)));
			adapter.InsertCommand.ExecuteNonQuery();
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			// On failure the caller's transaction is left open, and rolling it back is up to the
			// caller.
			throw new DataAccessException(StringTable.ajK(), ex);
		}
	}

	public static void InsertLinked(Guid firstId, Guid secondId)
	{
		GroupAdapter adapter = null;
		try
		{
			adapter = new GroupAdapter(ref DbConnectionManager.Connection);
			adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
			// Runs the adapter's DeleteCommand in a transaction of its own, with firstId bound
			// under the vC name and secondId under the ajk name.
			adapter.DeleteCommand.Transaction = adapter.Transaction;
			DbAdapterHelper.AddValueParameter(adapter.DeleteCommand, StringTable.vC(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(firstId)));
			DbAdapterHelper.AddValueParameter(adapter.DeleteCommand, StringTable.ajk(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(secondId)));
			adapter.DeleteCommand.ExecuteNonQuery();
			adapter.Transaction.Commit();
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			adapter.Transaction.Rollback();
			throw new DataAccessException(StringTable.ajL(), ex);
		}
	}

	public static void DeleteByGuid(Guid id)
	{
		GroupAdapter adapter = null;
		try
		{
			adapter = new GroupAdapter(ref DbConnectionManager.Connection);
			adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
			// Executes SelectParentCommand with the single id parameter and commits it in its own
			// transaction. DeleteByGuidInTransaction runs the same command in a transaction the
			// caller supplies.
			adapter.SelectParentCommand.Transaction = adapter.Transaction;
			DbAdapterHelper.AddValueParameter(adapter.SelectParentCommand, StringTable.vC(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
			adapter.SelectParentCommand.ExecuteNonQuery();
			adapter.Transaction.Commit();
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			adapter.Transaction.Rollback();
			throw new DataAccessException(StringTable.ajL(), ex);
		}
	}

	public static void DeleteByGuidInTransaction(Guid id, IDbTransaction transaction)
	{
		try
		{
			GroupAdapter adapter = new GroupAdapter(ref DbConnectionManager.Connection);
			adapter.Transaction = transaction;
			adapter.SelectParentCommand.Transaction = adapter.Transaction;
			DbAdapterHelper.AddValueParameter(adapter.SelectParentCommand, StringTable.vC(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
			adapter.SelectParentCommand.ExecuteNonQuery();
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			throw new DataAccessException(StringTable.ajL(), ex);
		}
	}

	private static void EnrichRows(ItemDataSet2 dataSet)
	{
		// Report links are read once from ReportProvider.A() and matched to each row by a filter
		// built from row.A.
		ReportData reportData = ReportProvider.A();
		ArrayList extraRows = new ArrayList();
		foreach (ItemDataSet2.EntryRow row in dataSet.A.Rows)
		{
			row.f = StringTable.ajl();
			DataRow[] links = reportData.A.Select(string.Format(StringTable.ajM(), row.A.ToString()));
			// A row without any link gets fixed placeholder values and Guid.Empty in B and b, so
			// the category lookup below searches for it under the Guid.Empty key.
			if (links.Length == 0)
			{
				row.D = StringTable.ajm();
				row.b = Guid.Empty;
				row.B = Guid.Empty;
			}
			else
			{
				// The first link is written onto the existing row. Every further link produces a
				// copy of the row carrying that link's values, so a row with three links ends up
				// as three rows.
				bool isFirst = true;
				foreach (DataRow link in links)
				{
					ReportData.ContractLink contractLink = (ReportData.ContractLink)link;
					if (isFirst)
					{
						row.B = contractLink.A;
						row.b = contractLink.a;
						row.D = contractLink.D;
						row.e = Convert.ToInt32(contractLink.d);
						row.d = contractLink.b;
						isFirst = false;
					}
					else
					{
						extraRows.Add(CopyMissingFields(row, contractLink, dataSet));
					}
				}
			}
		}
		// The copies are added only after the loop, because adding rows to dataSet.A.Rows while it
		// is being enumerated would break the enumeration.
		foreach (ItemDataSet2.EntryRow extraRow in extraRows)
		{
			dataSet.A.Rows.Add(extraRow);
		}
		Hashtable categories = new Hashtable();
		// Hashtable.Add throws on a repeated key, so two category records with the same A make
		// EnrichRows fail.
		foreach (RecordSet2.ProcedureTypeRecord record in global::DataSync.RecordQueries.LoadAll().A)
		{
			categories.Add(record.A, record);
		}
		// This pass also covers the copies just added, so every row, original or copy, gets its
		// category label and its prefix.
		foreach (ItemDataSet2.EntryRow row in dataSet.A.Rows)
		{
			if (row.c)
			{
				row.C = row.C;
			}
			if (categories.ContainsKey(row.B))
			{
				RecordSet2.ProcedureTypeRecord category = (RecordSet2.ProcedureTypeRecord)categories[row.B];
				row.g = category.B;
				// For example, with row.e 7, D becomes category.b, then CW(), then
				// FormatTwoDigits(7), then LocalText487(), then the previous D.
				row.D = string.Concat(new string[] { category.b, StringTable.CW(), FormatTwoDigits(row.e), StringTable.LocalText487(), row.D });
			}
			else
			{
				row.g = StringTable.ajN();
			}
		}
	}

	public static ItemDataSet2.EntryRow CopyMissingFields(ItemDataSet2.EntryRow source, ReportData.ContractLink link, ItemDataSet2 dataSet)
	{
		// Each field is set only when its paired check on source or link returns false; a field
		// that is skipped keeps whatever value the new row starts with. B, b, D, e and d come from
		// the link and the other fields from the source, which gives a copy of the source entry
		// with the extra link's values in place of the first link's.
		ItemDataSet2.EntryRow copy = dataSet.A.k();
		if (!source.J())
		{
			copy.A = source.A;
		}
		if (!source.K())
		{
			copy.a = source.a;
		}
		if (!source.N())
		{
			copy.C = source.C;
		}
		if (!source.O())
		{
			copy.c = source.c;
		}
		if (!source.T())
		{
			copy.F = source.F;
		}
		if (!source.V())
		{
			copy.G = source.G;
		}
		if (!source.R())
		{
			copy.E = source.E;
		}
		if (!source.U())
		{
			copy.f = source.f;
		}
		if (!source.X())
		{
			copy.H = source.H;
		}
		if (!link.G())
		{
			copy.B = link.A;
		}
		if (!link.H())
		{
			copy.b = link.a;
		}
		if (!link.M())
		{
			copy.D = link.D;
		}
		if (!link.N())
		{
			copy.e = link.d;
		}
		if (!link.J())
		{
			copy.d = link.b;
		}
		if (!source.Y())
		{
			copy.h = source.h;
		}
		if (!source.Z())
		{
			copy.I = source.I;
		}
		return copy;
	}

	public static string FormatTwoDigits(int value)
	{
		string text;
		// Any value below 10, including zero and negatives, gets the LocalText511 prefix: 7
		// becomes LocalText511() + "7", while 12 stays "12".
		if (value < 10)
		{
			text = StringTable.LocalText511() + value.ToString();
		}
		else
		{
			text = value.ToString();
		}
		return text;
	}

	public static void RemoveDuplicateRows(ItemDataSet2 dataSet, bool useSecondKey)
	{
		// First pass: for each row, find all rows that share its A and B values. If there is more
		// than one, record each as a key made of columns 0, 1, 3 and 2 joined by the aeE
		// separator, skipping keys already seen.
		ArrayList keys = new ArrayList();
		foreach (ItemDataSet2.EntryRow row in dataSet.A)
		{
			DataRow[] matches = dataSet.A.Select(string.Format(StringTable.ajn(), row.A.ToString(), row.B.ToString()));
			if (matches.Length > 1)
			{
				for (int i = 0; i <= matches.Length - 1; i++)
				{
					string key = string.Concat(new string[] { matches[i][0].ToString(), StringTable.aeE(), matches[i][1].ToString(), StringTable.aeE(), matches[i][3].ToString(), StringTable.aeE(), matches[i][2].ToString() });
					if (keys.IndexOf(key) == -1)
					{
						keys.Add(key);
					}
				}
			}
		}
		// Second pass: reduce each key to a group made of column 0, then column 3 if useSecondKey
		// is true or column 1 if not, then column 2. Split breaks at any separator character, so
		// these positions assume that no value contains one.
		ArrayList groups = new ArrayList();
		foreach (object key in keys)
		{
			string[] parts = Conversions.ToString(key).Split(StringTable.aeE().ToCharArray());
			string group = parts[0] + StringTable.aeE();
			if (useSecondKey)
			{
				group += parts[2];
			}
			else
			{
				group += parts[1];
			}
			group = group + StringTable.aeE() + parts[3];
			if (groups.IndexOf(group) == -1)
			{
				groups.Add(group);
			}
		}
		// Third pass: select the rows of each group and remove all but the first. For example,
		// three matches keep duplicates[0] and remove duplicates[1] and duplicates[2].
		foreach (object group in groups)
		{
			string[] parts = Conversions.ToString(group).Split(StringTable.aeE().ToCharArray());
			string filter = StringTable.ajO() + parts[0] + StringTable.ajo();
			if (useSecondKey)
			{
				filter += string.Format(StringTable.ajP(), parts[1]);
			}
			else
			{
				filter = filter + StringTable.ajp() + parts[1] + StringTable.Kn();
			}
			filter += string.Format(StringTable.ajQ(), parts[2]);
			DataRow[] duplicates = dataSet.A.Select(filter);
			if (duplicates.Length > 0)
			{
				for (int i = 1; i <= duplicates.Length - 1; i++)
				{
					// Rows.Remove takes the row out of the table instead of marking it Deleted, so
					// the removal exists in memory only and no delete is recorded.
					dataSet.A.Rows.Remove(duplicates[i]);
				}
			}
		}
	}

	public static ItemDataSet2 LoadExcluding(Guid id, bool includeFirst = false, bool includeSecond = false, bool includeExcluded = false, string searchText = null)
	{
		searchText = EscapeFilterText(searchText);
		ItemDataSet2 allRows = LoadFiltered(true);
		ItemDataSet2 result = new ItemDataSet2();
		// The clauses for includeFirst and includeSecond are put in front of the filter. With both
		// false, the filter reads ajr, then ajR, then the id clause, followed by one ajS clause
		// for each Guid in RecordQueries.ExcludedGuids unless includeExcluded is true.
		string filter = string.Format(StringTable.ajq(), id.ToString());
		if (!includeFirst)
		{
			filter = StringTable.ajR() + filter;
		}
		if (!includeSecond)
		{
			filter = StringTable.ajr() + filter;
		}
		if (!includeExcluded)
		{
			foreach (Guid excludedId in RecordQueries.ExcludedGuids)
			{
				filter += string.Format(StringTable.ajS(), excludedId);
			}
		}
		// A null searchText stays null after escaping and, like blank text, adds no search clause.
		if (!string.IsNullOrWhiteSpace(searchText))
		{
			if (DbConnectionManager.GetConnectionKind(DbConnectionManager.Connection) == DbConnectionManager.ConnectionKind.Npgsql)
			{
				filter += string.Format(StringTable.ajs(), searchText);
			}
			else
			{
				filter += string.Format(StringTable.ajT(), searchText);
			}
		}
		result.Merge(allRows.A.Select(filter));
		return result;
	}

	public static ItemDataSet2 LoadByFlags(bool firstFlag, bool secondFlag, string searchText = null)
	{
		searchText = EscapeFilterText(searchText);
		ItemDataSet2 allRows = LoadFiltered(true);
		ItemDataSet2 result = new ItemDataSet2();
		string filter;
		// When secondFlag is true, only firstFlag is filtered on. When it is false, ajJ and
		// "False" are appended, so both flags take part in the filter.
		if (secondFlag)
		{
			filter = StringTable.ajt() + firstFlag.ToString();
		}
		else
		{
			filter = string.Concat(StringTable.ajt(), firstFlag.ToString(), StringTable.ajJ(), secondFlag.ToString());
		}
		if (!string.IsNullOrWhiteSpace(searchText))
		{
			if (DbConnectionManager.GetConnectionKind(DbConnectionManager.Connection) == DbConnectionManager.ConnectionKind.Npgsql)
			{
				filter += string.Format(StringTable.ajs(), searchText);
			}
			else
			{
				filter += string.Format(StringTable.ajT(), searchText);
			}
		}
		result.Merge(allRows.A.Select(filter));
		return result;
	}

	public static ItemDataSet2 LoadByStatus(bool status, string searchText = null)
	{
		searchText = EscapeFilterText(searchText);
		ItemDataSet2 allRows = LoadFiltered(true);
		ItemDataSet2 result = new ItemDataSet2();
		string filter;
		// When status is true, the fixed ajU filter is used. When it is false, the filter is aju
		// followed by "False".
		if (status)
		{
			filter = StringTable.ajU();
		}
		else
		{
			filter = StringTable.aju() + status.ToString();
		}
		if (!string.IsNullOrWhiteSpace(searchText))
		{
			if (DbConnectionManager.GetConnectionKind(DbConnectionManager.Connection) == DbConnectionManager.ConnectionKind.Npgsql)
			{
				filter += string.Format(StringTable.ajs(), searchText);
			}
			else
			{
				filter += string.Format(StringTable.ajT(), searchText);
			}
		}
		result.Merge(allRows.A.Select(filter));
		return result;
	}

	public static ItemDataSet2 LoadMatchingGuid(Guid id)
	{
		ItemDataSet2 allRows = LoadFiltered(true);
		ItemDataSet2 result = new ItemDataSet2();
		// Like the other in-memory searches, this one reloads and enriches every row before Select
		// narrows them by id.
		result.Merge(allRows.A.Select(string.Format(StringTable.ajV(), id.ToString())));
		return result;
	}

	public static ArrayList ListNames(Guid id)
	{
		ItemDataSet2 dataSet = LoadMatchingGuid(id);
		ArrayList names = new ArrayList();
		foreach (ItemDataSet2.EntryRow row in dataSet.A.Rows)
		{
			names.Add(row.C);
		}
		return names;
	}

	public static ItemDataSet2 LoadByPairFilter(Guid firstId, Guid secondId)
	{
		ItemDataSet2 allRows = LoadFiltered(true);
		ItemDataSet2 result = new ItemDataSet2();
		// secondId is passed as the first format argument and firstId as the second.
		result.Merge(allRows.A.Select(string.Format(StringTable.ajv(), secondId.ToString(), firstId.ToString())));
		return result;
	}

	public static bool ContainsMatch(ItemDataSet2.EntryRow row, DataRow[] rows)
	{
		foreach (DataRow dataRow in rows)
		{
			ItemDataSet2.EntryRow candidate = (ItemDataSet2.EntryRow)dataRow;
			// The search stops at the first row that equals row on both A and a, and an empty
			// array returns false. Every element must be an EntryRow, or the cast throws.
			if (candidate.A == row.A && candidate.a == row.a)
			{
				return true;
			}
		}
		return false;
	}

	private static string EscapeFilterText(string text)
	{
		if (text == null)
		{
			return null;
		}
		// This keeps a quote in the text from ending the quoted literal in a Select expression.
		// Null passes through unchanged so that callers can test it with IsNullOrWhiteSpace.
		return text.Replace("'", "''");
	}
}
