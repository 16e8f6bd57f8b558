/*
 * Reads and writes ChangeDataSet content through an ActivityAdapter built on the shared
 * DbConnectionManager.Connection, with a new adapter on every call. The two write methods open a
 * ReadCommitted transaction, attach it to the one command they use, send rows of a single change
 * state through DbAdapterHelper.UpdateTable, and then commit or roll back. The load methods set
 * the data adapter's SelectCommand to one of the adapter's prepared commands, add Guid parameters
 * in a fixed order and fill a data set. Every failure is recorded with ProjectData.SetProjectError
 * and rethrown as a DataAccessException that holds the original as its inner exception.
 */
using System;
using System.Data;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using AmaCore;
using App.Data;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataSync;
using Microsoft.VisualBasic.CompilerServices;

namespace DataAccess;

[ComVisible(true)]
public class ChangePersister
{
	public static void InsertAdded(ChangeDataSet dataSet)
	{
		// Declared outside the try so the catch can reach its transaction. If the constructor
		// throws, it stays null and the null-conditional rollback does nothing.
		ActivityAdapter adapter = null;
		try
		{
			adapter = new ActivityAdapter(ref DbConnectionManager.Connection);
			adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
			// The insert command is enlisted in the new transaction so that its writes are
			// committed or undone together with it.
			adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
			// GetChanges(DataRowState.Added) gives the adapter a copy holding only new rows, so
			// modified or deleted rows in the same table are not written by this call.
			DbAdapterHelper.UpdateTable(adapter.DataAdapter, dataSet.A.GetChanges(DataRowState.Added));
			adapter.Transaction.Commit();
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			// Both null checks matter here: a failure in the constructor or in BeginTransaction
			// leaves nothing to roll back.
			adapter?.Transaction?.Rollback();
			throw new DataAccessException(StringTable.ajW(), ex);
		}
	}

	public static void UpdateModified(ChangeDataSet dataSet)
	{
		ActivityAdapter adapter = null;
		try
		{
			adapter = new ActivityAdapter(ref DbConnectionManager.Connection);
			adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
			adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
			// Follows the same sequence as InsertAdded, but only rows in the Modified state reach
			// the adapter, and the update command is enlisted instead of the insert command.
			DbAdapterHelper.UpdateTable(adapter.DataAdapter, dataSet.A.GetChanges(DataRowState.Modified));
			adapter.Transaction.Commit();
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			adapter?.Transaction?.Rollback();
			throw new DataAccessException(StringTable.ajW(), ex);
		}
	}

	public static ChangeDataSet LoadAll()
	{
		try
		{
			ActivityAdapter adapter = new ActivityAdapter(ref DbConnectionManager.Connection);
			ChangeDataSet dataSet = new ChangeDataSet();
			// No parameters are added, so the data set receives the whole result of the adapter's
			// SecondaryCommand.
			adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
			adapter.DataAdapter.Fill(dataSet);
			return dataSet;
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			throw new DataAccessException(StringTable.ajw(), ex);
		}
	}

	public static ChangeDataSet LoadByGuids(Guid firstKey, Guid secondKey)
	{
		try
		{
			ActivityAdapter adapter = new ActivityAdapter(ref DbConnectionManager.Connection);
			ChangeDataSet dataSet = new ChangeDataSet();
			adapter.DataAdapter.SelectCommand = adapter.SelectCommand;
			// Parameters are added by the names StringTable returns, and each Guid passes through
			// RecordHelper.ToDbValue before it is bound.
			DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(firstKey)));
			DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.VW(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(secondKey)));
			adapter.DataAdapter.Fill(dataSet);
			return dataSet;
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			throw new DataAccessException(StringTable.ajw(), ex);
		}
	}

	public static void FillFiltered(Guid firstKey, Guid secondKey, Guid thirdKey, Guid fourthKey, ChangeDataSet dataSet)
	{
		try
		{
			ActivityAdapter adapter = new ActivityAdapter(ref DbConnectionManager.Connection);
			adapter.DataAdapter.SelectCommand = adapter.SelectActivityCommand;
			DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(firstKey)));
			DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.VW(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(secondKey)));
			DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.vC(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(thirdKey)));
			DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.ajX(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(fourthKey)));
			// Fills the caller's data set instead of a new one, so rows are added to whatever that
			// set already holds.
			adapter.DataAdapter.Fill(dataSet);
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			throw new DataAccessException(StringTable.ajw(), ex);
		}
	}

	public static ChangeDataSet LoadByThreeKeys(Guid firstKey, Guid secondKey, Guid thirdKey)
	{
		try
		{
			ActivityAdapter adapter = new ActivityAdapter(ref DbConnectionManager.Connection);
			ChangeDataSet dataSet = new ChangeDataSet();
			// InsertActivityCommand is used as the select command here. It is bound with the same
			// first three parameter names as FillFiltered but has no fourth.
			adapter.DataAdapter.SelectCommand = adapter.InsertActivityCommand;
			DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(firstKey)));
			DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.VW(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(secondKey)));
			DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.vC(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(thirdKey)));
			adapter.DataAdapter.Fill(dataSet);
			return dataSet;
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			throw new DataAccessException(StringTable.ajw(), ex);
		}
	}
}
