/*
 * Creates, saves, deletes and loads RecordBatch rows through a ManProcAdapter on the shared
 * DbConnectionManager connection. Writers open a ReadCommitted transaction and enlist the command
 * they use, then commit. On failure they roll back any transaction that exists and rethrow as
 * DataAccessException. Loaders bind a Guid and fill a new RecordBatch. CreateNewRecord fills a row
 * from CreateRecordRow with dates from ProcedureService and passes it to InsertRecord.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic;
using log4net;
using App.Data2;
using App.Data4;
using App.Resources;
using DataSync;
using CreditorRegistry;
using System.Runtime.InteropServices;
using AmaCore;

namespace DataAccess
{
	[ComVisible(true)]
	public class RecordRepository
	{
		private static ILog Log = LogFactory.GetLogger();

		public RecordRepository()
		{
		}

		public static RecordBatch.RecordBatchRow CreateRecordRow(RecordBatch batch) // Получить новую запись
		{
			// The row is not added to the table; the caller must add it before inserting.
			RecordBatch.RecordBatchRow row = batch.Records.NewRecordBatchRow();
			row.Id = Guid.NewGuid();
			return row;
		}

		public static Guid InsertRecord(RecordBatch batch) // Создание записи
		{
			ManProcAdapter adapter = null;
			try
			{
				adapter = new ManProcAdapter(ref DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
				// Sends only Added rows. The row read next comes from a second GetChanges copy,
				// but its Id equals the one assigned in CreateRecordRow.
				DbAdapterHelper.UpdateTable(adapter.DataAdapter, batch.Records.GetChanges(DataRowState.Added));
				RecordBatch.RecordBatchRow row = (RecordBatch.RecordBatchRow)batch.Records.GetChanges(DataRowState.Added).Rows[0];
				adapter.Transaction.Commit();
				return row.Id;
			}
			catch (Exception ex) when (ex is Exception ex2)
			{
				ProjectData.SetProjectError(ex2);
				Exception exc = ex2;
				// The null-conditional calls cover a failure before the adapter or its transaction
				// exists.
				adapter?.Transaction?.Rollback();
				throw new DataAccessException(StringTable.abW(), exc);
			}
		}

		public static Guid CreateNewRecord(Guid ruId) // Создание записи
		{
			RecordBatch batch = new RecordBatch();
			RecordBatch.RecordBatchRow row = CreateRecordRow(batch);
			// Local date truncated to midnight, so the created and updated dates match on a new
			// row.
			row.CreatedDate = DateTime.Now.Date;
			row.ProcedureId = ruId;
			row.UpdatedDate = DateTime.Now.Date;
			ManagerProcedureDataSet procedure = ProcedureService.LoadByIdentifier(ruId);
			// The effective date is derived from the procedure loaded for the same id that the row
			// stores.
			row.EffectiveDate = ProcedureService.GetEffectiveDate(procedure);
			batch.Records.AddRecordBatchRow(row);
			return InsertRecord(batch);
		}

		public static void UpdateRecord(RecordBatch batch) // Сохранить запись
		{
			ManProcAdapter adapter = null;
			try
			{
				adapter = new ManProcAdapter(ref DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
				// Update works on a change copy, so rows in the caller's batch stay Modified
				// afterwards.
				adapter.DataAdapter.Update(batch.GetChanges(DataRowState.Modified));
				adapter.Transaction.Commit();
			}
			catch (Exception ex) when (ex is Exception ex2)
			{
				ProjectData.SetProjectError(ex2);
				Exception exc = ex2;
				adapter?.Transaction?.Rollback();
				throw new DataAccessException(StringTable.abw(), exc);
			}
		}

		public static void DeleteRecord(Guid id) // Удалить запись
		{
			ManProcAdapter adapter = null;
			try
			{
				adapter = new ManProcAdapter(ref DbConnectionManager.Connection);
				adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
				adapter.DeleteCommand.Transaction = adapter.Transaction;
				// Sets a member of the delete command's parameter through late binding. Both the
				// member and the parameter are named by StringTable, and the value is the
				// converted id.
				NewLateBinding.LateSetComplex(adapter.DeleteCommand.Parameters[StringTable.abX()], null, StringTable.ua(), new object[1] { RecordHelper.ToDbValue(id) }, null, null, false, true);
				adapter.DeleteCommand.ExecuteNonQuery();
				adapter.Transaction.Commit();
			}
			catch (Exception ex) when (ex is Exception ex2)
			{
				ProjectData.SetProjectError(ex2);
				Exception exc = ex2;
				adapter?.Transaction?.Rollback();
				throw new DataAccessException(StringTable.abx(), exc);
			}
		}

		public static RecordBatch LoadRecord(Guid id)
		{
			// Writes a warning with the class name on every call, before querying.
			Log.WarnFormat(StringTable.ue(), typeof(RecordRepository).Name);
			try
			{
				ManProcAdapter adapter = new ManProcAdapter(ref DbConnectionManager.Connection);
				RecordBatch batch = new RecordBatch();
				adapter.DataAdapter.SelectCommand = ((AdapterBase)adapter).SelectCommand;
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.abY(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
				adapter.DataAdapter.Fill(batch);
				return batch;
			}
			catch (Exception ex) when (ex is Exception ex2)
			{
				ProjectData.SetProjectError(ex2);
				Exception exc = ex2;
				throw new DataAccessException(StringTable.aby(), exc);
			}
		}

		public static RecordBatch LoadRecordFiltered(Guid id)
		{
			try
			{
				ManProcAdapter adapter = new ManProcAdapter(ref DbConnectionManager.Connection);
				RecordBatch batch = new RecordBatch();
				adapter.DataAdapter.SelectCommand = adapter.SelectCommand;
				// Uses the same select command as LoadRecord but binds a differently named
				// parameter, the same name the RecordService2 loaders bind.
				DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
				adapter.DataAdapter.Fill(batch);
				return batch;
			}
			catch (Exception ex) when (ex is Exception ex2)
			{
				ProjectData.SetProjectError(ex2);
				Exception exc = ex2;
				throw new DataAccessException(StringTable.aby(), exc);
			}
		}
	}
}
