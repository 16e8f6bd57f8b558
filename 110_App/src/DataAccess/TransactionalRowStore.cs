/*
 * Reads and writes item rows through ProcedureIdAdapter instances on the shared
 * DbConnectionManager.Connection, using static methods only. Each write opens its own
 * ReadCommitted transaction, enlists the command it needs and commits on success. On failure, a
 * write rolls back only if a transaction was started, then rethrows as DataAccessException. Loads
 * fill a fresh ItemDataSet through a select command with one bound parameter; FetchByKey, which
 * LinkStore.DescribeLinks also calls, logs a warning each time.
 */
using System;
using System.Xml.Serialization;
using System.Data;
using System.Security;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using log4net;
using AmaCore;
using App.Data2;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataSync;

namespace DataAccess
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class TransactionalRowStore
    {
        /// <summary>
        /// Logger used only by FetchByKey.
        /// </summary>
        private static ILog Log = LogFactory.GetLogger();

        public TransactionalRowStore()
        {
        }

        /// <summary>
        /// Creates a detached item row with a fresh Guid as its Id; the caller must add it to
        /// items.Items before InsertAdded can see it.
        /// </summary>
        public static ItemDataSet.ItemRow CreateRowWithId(ItemDataSet items)
        {
            var row = items.Items.NewItemRow();
            row.Id = Guid.NewGuid();
            return row;
        }

        /// <summary>
        /// Inserts the added item rows and returns the Id of the first of them, read from a second
        /// copy of the added changes.
        /// </summary>
        public static Guid InsertAdded(ItemDataSet items)
        {
            ProcedureIdAdapter adapter = null;
            try
            {
                adapter = new ProcedureIdAdapter(ref DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
                DbAdapterHelper.UpdateTable((IDataAdapter)adapter.DataAdapter, items.Items.GetChanges(DataRowState.Added));
                var row = (ItemDataSet.ItemRow)items.Items.GetChanges(DataRowState.Added).Rows[0];
                adapter.Transaction.Commit();

                return row.Id;
            }
            catch (Exception ex)
            {
                // Both checks are needed because the adapter constructor or BeginTransaction can
                // fail before there is anything to roll back.
                if (adapter != null && adapter.Transaction != null)
                    adapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.ItemInsertError(), ex);
            }
        }

        /// <summary>
        /// Sends only modified item rows through the update command; added and deleted rows are
        /// ignored.
        /// </summary>
        public static void UpdateModified(ItemDataSet items)
        {
            ProcedureIdAdapter adapter = null;
            try
            {
                adapter = new ProcedureIdAdapter(ref DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                adapter.DataAdapter.Update(items.GetChanges(DataRowState.Modified));
                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                if (adapter != null && adapter.Transaction != null)
                    adapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.ItemUpdateError(), ex);
            }
        }

        /// <summary>
        /// Deletes one item by id, setting the delete parameter through late binding with a
        /// property name taken from StringTable.
        /// </summary>
        public static void DeleteById(Guid id)
        {
            ProcedureIdAdapter adapter = null;
            try
            {
                adapter = new ProcedureIdAdapter(ref DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.DeleteCommand.Transaction = adapter.Transaction;
                NewLateBinding.LateSetComplex(adapter.DeleteCommand.Parameters[StringTable.ItemIdParameter()], null, StringTable.ParameterPropertyName(), new object[] { RecordHelper.ToDbValue(id) }, null, null, false, true);
                adapter.DeleteCommand.ExecuteNonQuery();
                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                if (adapter != null && adapter.Transaction != null)
                    adapter.Transaction.Rollback();
                throw new DataAccessException(StringTable.ItemDeleteError(), ex);
            }
        }

        /// <summary>
        /// Loads items for id through the base SelectCommand and logs a warning naming this class
        /// before the query runs.
        /// </summary>
        public static ItemDataSet FetchByKey(Guid id)
        {
            Log.WarnFormat(StringTable.LoadWarningFormat(), typeof(TransactionalRowStore).Name);
            try
            {
                var adapter = new ProcedureIdAdapter(ref DbConnectionManager.Connection);
                var items = new ItemDataSet();
                adapter.DataAdapter.SelectCommand = ((AdapterBase)adapter).SelectCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.IdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                adapter.DataAdapter.Fill(items);
                return items;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.ItemLoadError(), ex);
            }
        }

        /// <summary>
        /// Loads the items whose owner matches ownerId through the adapter's SelectCommand; unlike
        /// FetchByKey, it logs no warning.
        /// </summary>
        public static ItemDataSet FetchByOwner(Guid ownerId)
        {
            try
            {
                var adapter = new ProcedureIdAdapter(ref DbConnectionManager.Connection);
                var items = new ItemDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.OwnerIdParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(ownerId)));
                adapter.DataAdapter.Fill(items);
                return items;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.ItemLoadError(), ex);
            }
        }
    }
}
