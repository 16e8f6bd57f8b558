/*
 * Loads and writes rows of a CreditorRegistry.j data set through a ProcedureGroupAdapter on the
 * shared DbConnectionManager.Connection. The load methods set one of the adapter's commands as the
 * data adapter's select command, add an id parameter where needed, and fill a new data set. The
 * write methods begin a ReadCommitted transaction, attach it to the command they run, commit, and
 * on failure roll back and rethrow wrapped in DataAccessException. CopyWithNewIds prepares a row
 * with fresh Guids that a caller can then pass to InsertChanges.
 */
using System;
using System.Data;
using System.Runtime.InteropServices;
using AmaCore;
using App.Data2;
using App.Data4;
using App.Resources;
using DataSync;
using log4net;

namespace DataAccess;

[ComVisible(true)]
public class DataSetRepository
{
	/// <summary>
	/// Used only by LoadByIdWithLogging.
	/// </summary>
	private static readonly ILog log = LogFactory.A();

	/// <summary>
	/// Takes the row returned by dataSet.A.E(), gives A and C new Guids and sets a to parentId; the
	/// caller receives the row and decides what to do with it.
	/// </summary>
	public static CreditorRegistry.j.esn CopyWithNewIds(CreditorRegistry.j dataSet, Guid parentId)
	{
		CreditorRegistry.j.esn row = dataSet.A.E();
		row.A = Guid.NewGuid();
		row.a = parentId;
		row.C = Guid.NewGuid();
		return row;
	}

	public static CreditorRegistry.j LoadAll()
	{
		try
		{
			ProcedureGroupAdapter adapter = new ProcedureGroupAdapter(ref DbConnectionManager.Connection);
			CreditorRegistry.j dataSet = new CreditorRegistry.j();
			// LoadAll uses the adapter's SecondaryCommand, which takes no parameters.
			adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
			adapter.DataAdapter.Fill(dataSet);
			return dataSet;
		}
		catch (Exception ex)
		{
			Exception ex2 = ex;
			throw new DataAccessException(StringTable.aeJ(), ex2);
		}
	}

	public static CreditorRegistry.j LoadById(Guid id)
	{
		try
		{
			ProcedureGroupAdapter adapter = new ProcedureGroupAdapter(ref DbConnectionManager.Connection);
			adapter.DataAdapter.SelectCommand = adapter.InsertCommand;
			DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RecordHelper.ToDbValue(id));
			CreditorRegistry.j dataSet = new CreditorRegistry.j();
			adapter.DataAdapter.Fill(dataSet);
			return dataSet;
		}
		catch (Exception ex)
		{
			Exception ex2 = ex;
			throw new DataAccessException(StringTable.aej(), ex2);
		}
	}

	public static CreditorRegistry.j LoadByIdWithLogging(Guid id)
	{
		// The warning, formatted with the class name, is logged on every call, before the query
		// runs.
		log.WarnFormat(StringTable.ue(), typeof(DataSetRepository).Name);
		try
		{
			ProcedureGroupAdapter adapter = new ProcedureGroupAdapter(ref DbConnectionManager.Connection);
			CreditorRegistry.j dataSet = new CreditorRegistry.j();
			// The cast selects the SelectCommand defined on AdapterBase.
			adapter.DataAdapter.SelectCommand = ((AdapterBase)adapter).SelectCommand;
			DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.aeK(), RecordHelper.ToDbValue(id));
			adapter.DataAdapter.Fill(dataSet);
			return dataSet;
		}
		catch (Exception ex)
		{
			Exception ex2 = ex;
			throw new DataAccessException(StringTable.aek(), ex2);
		}
	}

	public static void InsertChanges(CreditorRegistry.j dataSet, IDbTransaction transaction = null)
	{
		ProcedureGroupAdapter adapter = null;
		try
		{
			adapter = new ProcedureGroupAdapter(ref DbConnectionManager.Connection);
			// A caller-supplied transaction is committed or rolled back by this method itself, so
			// the caller must not commit it again.
			if (transaction != null)
			{
				adapter.Transaction = transaction;
			}
			else
			{
				adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
			}
			adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
			// Only rows in the Added state are sent. GetChanges returns null when there are none,
			// and that null goes to UpdateTable unchanged.
			DataTable dataTable = dataSet.A.GetChanges(DataRowState.Added);
			DbAdapterHelper.UpdateTable(adapter.DataAdapter, dataTable);
			adapter.Transaction.Commit();
		}
		catch (Exception ex)
		{
			Exception ex2 = ex;
			// If the adapter constructor throws, adapter is still null and no rollback is
			// attempted.
			adapter?.Transaction?.Rollback();
			throw new DataAccessException(StringTable.aeL(), ex2);
		}
	}

	public static void UpdateChanges(CreditorRegistry.j dataSet, IDbTransaction transaction = null)
	{
		ProcedureGroupAdapter adapter = null;
		try
		{
			adapter = new ProcedureGroupAdapter(ref DbConnectionManager.Connection);
			adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
			adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
			adapter.DataAdapter.Update(dataSet);
			adapter.Transaction.Commit();
		}
		catch (Exception ex)
		{
			Exception ex2 = ex;
			adapter?.Transaction?.Rollback();
			throw new DataAccessException(StringTable.ael(), ex2);
		}
	}

	public static int DeleteById(Guid id)
	{
		ProcedureGroupAdapter adapter = null;
		try
		{
			adapter = new ProcedureGroupAdapter(ref DbConnectionManager.Connection);
			adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
			adapter.DeleteCommand.Transaction = adapter.Transaction;
			DbAdapterHelper.AddValueParameter(adapter.DeleteCommand, StringTable.aeK(), RecordHelper.ToDbValue(id));
			// Returns the number of rows deleted: zero when no row has that id, and the
			// transaction is still committed.
			int result = adapter.DeleteCommand.ExecuteNonQuery();
			adapter.Transaction.Commit();
			return result;
		}
		catch (Exception ex)
		{
			Exception ex2 = ex;
			adapter?.Transaction?.Rollback();
			throw new DataAccessException(StringTable.aeM(), ex2);
		}
	}
}
