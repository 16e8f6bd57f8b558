/*
 * Reads and writes debtor bank card rows through a CardStateAdapter built on the shared
 * DbConnectionManager.Connection, with a new adapter for each call. Each write method opens a
 * ReadCommitted transaction, attaches it to the one command it runs, and commits. On any exception
 * it rolls back if a transaction was started and throws a DataAccessException wrapping the cause.
 * Loaders fill and return a fresh DebtorBankCardDataSet, while the name listings are lazy
 * iterators that keep a reader open until enumeration ends.
 */
using AmaCore;
using App.Data2;
using App.Data4;
using App.Resources;
using DataSync;
using log4net;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.Data;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace AppointmentSync;

[ComVisible(true)]
public class RecordStore
{
	private static ILog Log = LogFactory.GetLogger();

	/// <summary>
	/// Builds a detached row with a fresh Guid as its Id; the caller fills it and adds it to the
	/// table so that Insert sees it in the Added state.
	/// </summary>
	public static DebtorBankCardDataSet.DebtorBankCardRow NewRecord(DebtorBankCardDataSet dataSet)
	{
		DebtorBankCardDataSet.DebtorBankCardRow row = dataSet.DebtorBankCardTable.NewDebtorBankCardRow();
		row.Id = Guid.NewGuid();
		return row;
	}

	/// <summary>
	/// Returns the Id of the first added row, which is the Guid set by NewRecord. When the table
	/// holds no added rows it returns Guid.Empty, and the empty transaction is still committed.
	/// </summary>
	public static Guid Insert(DebtorBankCardDataSet dataSet)
	{
		CardStateAdapter l = null;
		Guid id = Guid.Empty;
		try
		{
			l = new CardStateAdapter(ref DbConnectionManager.Connection);
			l.Transaction = l.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
			l.DataAdapter.InsertCommand.Transaction = l.Transaction;
			// GetChanges returns null rather than an empty table when no row is in the Added
			// state, hence the null check.
			DataTable changes = dataSet.DebtorBankCardTable.GetChanges(DataRowState.Added);
			if (!Information.IsNothing(changes))
			{
				DbAdapterHelper.UpdateTable(l.DataAdapter, changes);
				// If two rows were added, both are written but only the first row's Id, in change
				// order, is returned.
				id = ((DebtorBankCardDataSet.DebtorBankCardRow)changes.Rows[0]).Id;
			}
			l.Transaction.Commit();
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			Exception ex2 = ex;
			// l is still null if the adapter constructor threw, and Transaction is null if
			// BeginTransaction threw; in either case there is nothing to roll back.
			l?.Transaction?.Rollback();
			throw new DataAccessException(StringTable.InsertFailedMessage(), ex2);
		}
		return id;
	}

	/// <summary>
	/// Sends only rows in the Modified state across the whole dataset, and only the update command
	/// joins the transaction, so added or deleted rows are left untouched here.
	/// </summary>
	public static void Update(DebtorBankCardDataSet dataSet)
	{
		CardStateAdapter l = null;
		try
		{
			l = new CardStateAdapter(ref DbConnectionManager.Connection);
			l.Transaction = l.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
			l.DataAdapter.UpdateCommand.Transaction = l.Transaction;
			DataSet changes = dataSet.GetChanges(DataRowState.Modified);
			if (!Information.IsNothing(changes))
			{
				l.DataAdapter.Update(changes);
			}
			l.Transaction.Commit();
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			Exception ex2 = ex;
			l?.Transaction?.Rollback();
			throw new DataAccessException(StringTable.UpdateFailedMessage(), ex2);
		}
	}

	/// <summary>
	/// Sets the id on the delete command's parameter through late binding on its value property,
	/// then executes it. The affected row count is discarded, so an id that matches nothing still
	/// commits without error.
	/// </summary>
	public static void Delete(Guid id)
	{
		CardStateAdapter l = null;
		try
		{
			l = new CardStateAdapter(ref DbConnectionManager.Connection);
			l.Transaction = l.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
			((AdapterBase)l).DeleteCommand.Transaction = l.Transaction;
			NewLateBinding.LateSetComplex(((AdapterBase)l).DeleteCommand.Parameters[StringTable.DeleteIdParameter()], null, StringTable.ValuePropertyName(), new object[1] { RecordHelper.ToDbValue(id) }, null, null, OptimisticSet: false, RValueBase: true);
			((AdapterBase)l).DeleteCommand.ExecuteNonQuery();
			l.Transaction.Commit();
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			Exception ex2 = ex;
			l?.Transaction?.Rollback();
			throw new DataAccessException(StringTable.DeleteFailedMessage(), ex2);
		}
	}

	/// <summary>
	/// A null connection falls back to the shared one. No transaction is opened, and an id with no
	/// match returns an empty dataset rather than null.
	/// </summary>
	public static DebtorBankCardDataSet LoadById(Guid id, IDbConnection connection = null)
	{
		try
		{
			if (connection == null)
			{
				connection = DbConnectionManager.Connection;
			}
			CardStateAdapter l = new CardStateAdapter(ref connection);
			DebtorBankCardDataSet y = new DebtorBankCardDataSet();
			// The secondary command replaces the default select, so the id is bound under the
			// LocalText680 parameter name rather than the id parameter used by LoadByIdLogged.
			l.DataAdapter.SelectCommand = l.SecondaryCommand;
			DbAdapterHelper.AddValueParameter(l.DataAdapter.SelectCommand, StringTable.LocalText680(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
			l.DataAdapter.Fill(y);
			return y;
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			Exception ex2 = ex;
			throw new DataAccessException(StringTable.LoadFailedMessage(), ex2);
		}
	}

	/// <summary>
	/// Logs a warning on every call, then fills the dataset from the adapter's own select command,
	/// filtered by id.
	/// </summary>
	public static DebtorBankCardDataSet LoadByIdLogged(Guid id)
	{
		Log.WarnFormat(StringTable.LoadByIdWarning(), typeof(RecordStore).Name);
		try
		{
			CardStateAdapter l = new CardStateAdapter(ref DbConnectionManager.Connection);
			DebtorBankCardDataSet y = new DebtorBankCardDataSet();
			l.DataAdapter.SelectCommand = ((AdapterBase)l).SelectCommand;
			DbAdapterHelper.AddValueParameter(l.DataAdapter.SelectCommand, StringTable.IdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
			l.DataAdapter.Fill(y);
			return y;
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			Exception ex2 = ex;
			throw new DataAccessException(StringTable.LoadByIdLoggedFailedMessage(), ex2);
		}
	}

	/// <summary>
	/// Binds the kind and the id to the adapter's select command and runs it as a non-query inside
	/// a transaction, with the same rollback and wrapping as the other writes.
	/// </summary>
	public static void SetValue(Guid id, ParticipantKind kind)
	{
		CardStateAdapter l = null;
		try
		{
			l = new CardStateAdapter(ref DbConnectionManager.Connection);
			l.Transaction = l.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
			l.SelectCommand.Transaction = l.Transaction;
			DbAdapterHelper.AddValueParameter(l.SelectCommand, StringTable.KindParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(kind)));
			DbAdapterHelper.AddValueParameter(l.SelectCommand, StringTable.IdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
			l.SelectCommand.ExecuteNonQuery();
			l.Transaction.Commit();
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			Exception ex2 = ex;
			l?.Transaction?.Rollback();
			throw new DataAccessException(StringTable.SetValueFailedMessage(), ex2);
		}
	}

	/// <summary>
	/// Runs lazily, so nothing happens until the caller starts enumerating, not even the warning.
	/// Connection errors therefore surface at the first MoveNext rather than at the call.
	/// </summary>
	public static IEnumerable<string> ListNames()
	{
		Log.WarnFormat(StringTable.ListNamesWarning(), typeof(RecordStore).Name);
		IDbCommand cmd = null;
		IDataReader reader = null;
		try
		{
			// Opening the reader and each read have their own try/catch blocks, kept apart from
			// the yield, because C# forbids yield return inside a try that has a catch. The outer
			// try/finally is allowed.
			try
			{
				CardStateAdapter l = new CardStateAdapter(ref DbConnectionManager.Connection);
				cmd = l.InsertCommand;
				reader = cmd.ExecuteReader();
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception ex2 = ex;
				throw new DataAccessException(StringTable.ListNamesFailedMessage(), ex2);
			}
			while (true)
			{
				string name;
				try
				{
					if (!reader.Read())
					{
						break;
					}
					// Skips null and whitespace-only values in the first column, so such rows
					// produce no name.
					if (reader.IsDBNull(0) || string.IsNullOrWhiteSpace(reader.GetString(0)))
					{
						continue;
					}
					name = reader.GetString(0);
				}
				catch (Exception ex)
				{
					ProjectData.SetProjectError(ex);
					Exception ex2 = ex;
					throw new DataAccessException(StringTable.ListNamesFailedMessage(), ex2);
				}
				yield return name;
			}
		}
		finally
		{
			// The reader and then the command are disposed here.
			reader?.Dispose();
			cmd?.Dispose();
		}
	}

	/// <summary>
	/// Follows the same lazy pattern as ListNames, but first binds relativeTo to the update command
	/// and then executes it as a reader.
	/// </summary>
	public static IEnumerable<string> ListNamesFor(Guid relativeTo)
	{
		Log.WarnFormat(StringTable.ListNamesForWarning(), typeof(RecordStore).Name);
		IDbCommand cmd = null;
		IDataReader reader = null;
		try
		{
			try
			{
				CardStateAdapter l = new CardStateAdapter(ref DbConnectionManager.Connection);
				cmd = l.UpdateCommand;
				DbAdapterHelper.AddValueParameter(cmd, StringTable.LocalText680(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(relativeTo)));
				reader = cmd.ExecuteReader();
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception ex2 = ex;
				throw new DataAccessException(StringTable.ListNamesForFailedMessage(), ex2);
			}
			while (true)
			{
				string name;
				try
				{
					if (!reader.Read())
					{
						break;
					}
					if (reader.IsDBNull(0) || string.IsNullOrWhiteSpace(reader.GetString(0)))
					{
						continue;
					}
					name = reader.GetString(0);
				}
				catch (Exception ex)
				{
					ProjectData.SetProjectError(ex);
					Exception ex2 = ex;
					throw new DataAccessException(StringTable.ListNamesForFailedMessage(), ex2);
				}
				yield return name;
			}
		}
		finally
		{
			// The finally block also runs when a caller leaves a foreach early, because disposing
			// the iterator runs pending finally blocks, so the reader is not left open.
			reader?.Dispose();
			cmd?.Dispose();
		}
	}

	/// <summary>
	/// Obtains the exists command by late binding on the adapter and binds psrn to it as a
	/// parameter.
	/// </summary>
	public static bool Exists(string psrn)
	{
		try
		{
			object obj = new CardStateAdapter(ref DbConnectionManager.Connection);
			using IDbCommand iDbCommand = (IDbCommand)NewLateBinding.LateGet(obj, null, StringTable.ExistsCommandName(), new object[0], null, null, null);
			DbAdapterHelper.AddValueParameter(iDbCommand, StringTable.PsrnParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(psrn)));
			// Converts the late-bound scalar result to an integer and returns true only above
			// zero, so a result of 3 gives true and 0 gives false.
			return Conversions.ToInteger(NewLateBinding.LateGet(NewLateBinding.LateGet(obj, null, StringTable.ExistsCommandName(), new object[0], null, null, null), null, StringTable.ExecuteScalarMethodName(), new object[0], null, null, null)) > 0;
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			Exception ex2 = ex;
			throw new DataAccessException(StringTable.ExistsFailedMessage(), ex2);
		}
	}

	/// <summary>
	/// Logs a warning, then fills the dataset with the rows that the account select command matches
	/// on both name and relativeTo.
	/// </summary>
	public static DebtorBankCardDataSet LoadByNameAndId(string name, Guid relativeTo)
	{
		Log.WarnFormat(StringTable.LoadByNameWarning(), typeof(RecordStore).Name);
		try
		{
			CardStateAdapter l = new CardStateAdapter(ref DbConnectionManager.Connection);
			DebtorBankCardDataSet y = new DebtorBankCardDataSet();
			l.DataAdapter.SelectCommand = l.SelectByAccountCommand();
			DbAdapterHelper.AddValueParameter(l.DataAdapter.SelectCommand, StringTable.NameParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(name)));
			DbAdapterHelper.AddValueParameter(l.DataAdapter.SelectCommand, StringTable.LocalText680(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(relativeTo)));
			l.DataAdapter.Fill(y);
			return y;
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			Exception ex2 = ex;
			throw new DataAccessException(StringTable.LoadByNameFailedMessage(), ex2);
		}
	}
}
