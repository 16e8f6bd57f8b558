/*
 * Saves, loads and edits rows of the sessionFile table in a RecordSet through a ProductAdapter on
 * DbConnectionManager.Connection. The save and delete methods open a ReadCommitted transaction,
 * enlist the data adapter's commands, send the selected row changes and commit. On failure they
 * roll back and rethrow as DataAccessException. The load methods pick one of the adapter's
 * commands as the query, bind the id and fill a new RecordSet. CopyRowValues and InterpolateRow
 * change rows only in memory and need a save method afterwards, and CloneRecords combines
 * LoadRecord and CreateRecord to insert copies of the loaded rows under targetId in one
 * transaction.
 */
using App.Data2;
using App.Data4;
using App.Resources;
using AmaCore;
using CreditorRegistry;
using DataSync;
using Microsoft.VisualBasic.CompilerServices;
using log4net;
using System;
using System.Data;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace AppointmentSync
{

    [ComVisible(true)]
    public class RecordService
    {

        private static ILog logger = LogFactory.GetLogger();

        public RecordService()
        {
        }

        /// <summary>
        /// Gives the new row a fresh Guid but does not add it to the table; the caller must call
        /// AddsessionFileRow, as CloneRecords does, before the row can be saved.
        /// </summary>
        public static RecordSet.Record CreateRecord(RecordSet recordSet)
        {
            RecordSet.Record record = recordSet.sessionFile.NewsessionFileRow();
            record.Id = Guid.NewGuid();
            return record;
        }

        public static void SaveInserts(RecordSet recordSet)
        {
            ProductAdapter adapter = null;
            try
            {
                adapter = new ProductAdapter(ref DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                // Only the insert command is enlisted, matching the Added-only changes passed to
                // UpdateTable below.
                adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;

                DbAdapterHelper.UpdateTable(adapter.DataAdapter, recordSet.sessionFile.GetChanges(DataRowState.Added));
                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception1 = ex;
                // If the adapter constructor or BeginTransaction threw, there is nothing to roll back.
                if (adapter != null && adapter.Transaction != null)
                    adapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.DataTransferError(), exception1);
            }
        }
        /// <summary>
        /// Passes the whole RecordSet, so added, modified and deleted rows may all be written; that
        /// is why all three commands are enlisted in the transaction first.
        /// </summary>
        public static void SaveChanges(RecordSet recordSet)
        {
            ProductAdapter adapter = null;
            try
            {
                adapter = new ProductAdapter(ref DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);

                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
                adapter.DataAdapter.DeleteCommand.Transaction = adapter.Transaction;
                adapter.DataAdapter.Update(recordSet);
                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception1 = ex;
                if (adapter != null && adapter.Transaction != null)
                    adapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.BeginDataUpdateProcess(), exception1);
            }
        }
        public static int SaveUpdates(RecordSet recordSet)
        {
            ProductAdapter adapter = null;
            try
            {
                adapter = new ProductAdapter(ref DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);

                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
                adapter.DataAdapter.DeleteCommand.Transaction = adapter.Transaction;
                // Only Modified rows are sent, and the count returned by UpdateTable is passed
                // back; on failure the message is the same one SaveChanges uses.
                int num = DbAdapterHelper.UpdateTable(adapter.DataAdapter, recordSet.sessionFile.GetChanges(DataRowState.Modified));
                adapter.Transaction.Commit();
                return num;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception1 = ex;
                if (adapter != null && adapter.Transaction != null)
                    adapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.BeginDataUpdateProcess(), exception1);
            }
        }
        public static RecordSet LoadRecord(Guid id)
        {
            try
            {
                ProductAdapter adapter = new ProductAdapter(ref DbConnectionManager.Connection);
                RecordSet recordSet = new RecordSet();
                // Uses SecondaryCommand with the id bound as ListKeyParameter, so the set holds
                // every row that query returns for the key, which may be more than one, as
                // CloneRecords expects.
                adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.ListKeyParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                adapter.DataAdapter.Fill(recordSet);
                return recordSet;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception1 = ex;
                throw new DataAccessException(StringTable.DataReceiveError(), exception1);
            }
        }
        public static RecordSet LoadRecordWithLog(Guid id)
        {
            // Each call logs a warning naming this class before loading, so every use of this
            // method shows up at warning level.
            logger.WarnFormat(StringTable.LoadDataCall(), typeof(RecordService).Name);
            try
            {
                ProductAdapter adapter = new ProductAdapter(ref DbConnectionManager.Connection);
                RecordSet recordSet = new RecordSet();
                // Binds through AdapterBase to its SelectCommand and uses RecordKeyParameter,
                // unlike LoadRecord's SecondaryCommand and ListKeyParameter.
                adapter.DataAdapter.SelectCommand = ((AdapterBase)adapter).SelectCommand;

                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.RecordKeyParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));

                adapter.DataAdapter.Fill(recordSet);
                return recordSet;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception1 = ex;
                throw new DataAccessException(StringTable.RecordLoadError(), exception1);
            }
        }
        public static RecordSet LoadRecordByCommand(Guid id)
        {
            RecordSet recordSet;

            try
            {
                ProductAdapter adapter = new ProductAdapter(ref DbConnectionManager.Connection);
                recordSet = new RecordSet();
                // The adapter's InsertCommand serves as the query here, with the id under
                // LocalText649.
                adapter.DataAdapter.SelectCommand = adapter.InsertCommand;

                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                adapter.DataAdapter.Fill(recordSet);

            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception1 = ex;
                throw new DataAccessException(StringTable.RecordLoadError(), exception1);
            }

            return recordSet;

        }
        public static int DeleteRecord(Guid id)
        {
            ProductAdapter adapter = null;
            try
            {
                adapter = new ProductAdapter(ref DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);

                ((AdapterBase)adapter).DeleteCommand.Transaction = adapter.Transaction;

                // The id is written by late binding into the first parameter of the delete
                // command, through the property named by ParameterPropertyName, after the command
                // was enlisted in the transaction; the command must therefore already hold at
                // least one parameter.
                NewLateBinding.LateSetComplex(((AdapterBase)adapter).DeleteCommand.Parameters[0], null, StringTable.ParameterPropertyName(), new object[] { RecordHelper.ToDbValue(id) }, null, null, false, true);
                // The affected row count is returned, for example 0 when no row matched id, and
                // the commit happens only after ExecuteNonQuery succeeds.
                int num = ((AdapterBase)adapter).DeleteCommand.ExecuteNonQuery();
                adapter.Transaction.Commit();
                return num;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception1 = ex;
                if (adapter != null && adapter.Transaction != null)
                    adapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.SessionDeleteError(), exception1);
            }
        }
        /// <summary>
        /// Copies every column except Id and TS from the row at sourceIndex into the row at
        /// targetIndex, so the target keeps its own Id and TS values.
        /// </summary>
        public static void CopyRowValues(RecordSet recordSet, int sourceIndex, int targetIndex)
        {
            RecordSet.RecordTable table;
            RecordSet.Record sourceRow;
            RecordSet.Record targetRow;
            try
            {
                table = recordSet.sessionFile;
                // Both rows are fetched before the equality check, so even equal indices must each
                // be a valid row index; otherwise the lookup throws and is wrapped as
                // DataAccessException.
                sourceRow = table[sourceIndex];
                targetRow = table[targetIndex];
                if (sourceIndex != targetIndex)
                {

                    foreach (DataColumn column in table.Columns)
                    {
                        // Columns are matched by Caption, so any column whose caption equals the
                        // Id or TS caption is skipped as well.
                        if (column.Caption != table.IdColumn.Caption && column.Caption != table.TSColumn.Caption)
                        {
                            targetRow[column] = sourceRow[column];
                        }
                    }
                }
                table = null;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception1 = ex;
                throw new DataAccessException(StringTable.SwapSessionFileError(), exception1);
            }
        }
        /// <summary>
        /// Sets each usable column of the row at index to the mean of its two neighbours, so 10 in
        /// the previous row and 14 in the next gives 12; index needs both neighbours, so it must
        /// lie between 1 and the row count minus 2, and the first or last row throws and surfaces
        /// as DataAccessException.
        /// </summary>
        public static void InterpolateRow(RecordSet recordSet, int index)
        {
            RecordSet.RecordTable table;
            RecordSet.Record previousRow, nextRow, currentRow;
            try
            {
                table = recordSet.sessionFile;
                previousRow = table[index - 1];
                nextRow = table[index + 1];
                currentRow = table[index];

                foreach (DataColumn column in table.Columns)
                {
                    // Id, SessionId and TS are never averaged, and a column that is DB null in
                    // either neighbour keeps the current row's value.
                    if (column.Caption != table.IdColumn.Caption
                        && column.Caption != table.SessionIdColumn.Caption
                        && column.Caption != table.TSColumn.Caption
                        && previousRow[column] != DBNull.Value
                        && nextRow[column] != DBNull.Value)
                    {
                        // Every other column is converted to double; a value that cannot be
                        // converted throws partway through the loop, after earlier columns of the
                        // current row were already changed.
                        currentRow[column] = 0.5
                            * (Conversions.ToDouble(previousRow[column]) + Conversions.ToDouble(nextRow[column]));
                    }
                }

                table = null;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception1 = ex;
                throw new DataAccessException(StringTable.InterpolateRowError(), exception1);
            }
        }
        /// <summary>
        /// LoadRecord runs outside the try block, so a load failure surfaces with its own
        /// DataReceiveError message instead of CloneRecordsError.
        /// </summary>
        public static void CloneRecords(Guid sourceId, Guid targetId)
        {
            RecordSet sourceSet = LoadRecord(sourceId);
            RecordSet targetSet = new RecordSet();
            foreach (RecordSet.Record sourceRow in sourceSet.sessionFile)
            {
                RecordSet.Record targetRow = CreateRecord(targetSet);
                // ItemArray copies every column, including the source Id and SessionId, which the
                // next two lines overwrite with a new Guid and targetId.
                targetRow.ItemArray = sourceRow.ItemArray;
                targetRow.Id = Guid.NewGuid();
                targetRow.SessionId = targetId;
                // Every row added here is in Added state, so GetChanges(Added) below sends all of
                // them as inserts in one transaction.
                targetSet.sessionFile.AddsessionFileRow(targetRow);
            }
            IDbTransaction dbTransaction = null;

            try
            {
                ProductAdapter adapter = new ProductAdapter(ref DbConnectionManager.Connection);
                dbTransaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                ((AdapterBase)adapter).InsertCommand.Transaction = dbTransaction;
                DbAdapterHelper.UpdateTable(adapter.DataAdapter, targetSet.sessionFile.GetChanges(DataRowState.Added));
                dbTransaction.Commit();
                return;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception1 = ex;
                // If the adapter constructor threw, dbTransaction is still null and there is
                // nothing to roll back.
                if (dbTransaction != null)
                    dbTransaction.Rollback();
                throw new DataAccessException(StringTable.CloneRecordsError(), exception1);
            }
        }
    }
}
