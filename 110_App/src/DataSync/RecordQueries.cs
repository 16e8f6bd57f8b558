/*
 * Static reads and writes for records held in RecordSet2, done through ChildItemTableAdapter on
 * the shared connection unless a caller passes one. The loaders choose one of the adapter's
 * commands as the data adapter's select command, bind p_item_id or p_app_id, and fill a new
 * RecordSet2. Errors are rethrown as DataAccessException. InsertPage is the compound path: it
 * copies a source record, then clones each of the source's processes and actions. All of its
 * inserts run in one ReadCommitted transaction, so nothing is left behind on failure. SaveChanges
 * and DeletePage begin and commit their own transactions.
 */
using System;
using System.Data;
using System.Collections.Generic;

using AmaCore;
using App.Data;
using App.Data2;
using App.Data4;
using AppointmentSync;
using CreditorRegistry;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace DataSync
{
    /// <summary>
    /// Exposed to COM. All members except the empty constructor are static, and the only shared
    /// state is the logger.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class RecordQueries
    {
        /// <summary>
        /// Receives the deprecation warnings written by the two by-id loaders.
        /// </summary>
        private static readonly log4net.ILog logger = LogFactory.A();
        public RecordQueries()
        {
        }

        /// <summary>
        /// Fills every record from SecondaryCommand with no parameters.
        /// </summary>
        public static RecordSet2 LoadAll()
        {
            try
            {
                ChildItemTableAdapter adapter = new ChildItemTableAdapter(ref DbConnectionManager.Connection);
                RecordSet2 recordSet = new RecordSet2();
                adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
                adapter.DataAdapter.Fill(recordSet);
                return recordSet;
            }
            catch (Exception ex)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
                Exception exception = ex;
                throw new DataAccessException("Ошибка в методе GetList Items_Console.DS_Item", exception);
            }
        }

        /// <summary>
        /// Fills from the adapter's InsertCommand used as the select command. ToObjectList builds
        /// its list from this result.
        /// </summary>
        public static RecordSet2 LoadAllWithCommand()
        {
            try
            {
                ChildItemTableAdapter adapter = new ChildItemTableAdapter(ref DbConnectionManager.Connection);
                RecordSet2 recordSet = new RecordSet2();
                adapter.DataAdapter.SelectCommand = adapter.InsertCommand;
                adapter.DataAdapter.Fill(recordSet);
                return recordSet;
            }
            catch (Exception ex)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
                Exception exception = ex;
                throw new DataAccessException("Ошибка в методе GetList Items_Console.DS_Item", exception);
            }
        }

        /// <summary>
        /// Logs a deprecation warning on every call, including calls from GetNameById and
        /// InsertPage. A null connection falls back to the shared one. When a transaction is given,
        /// it is set on both the adapter and the data adapter's select command.
        /// </summary>
        public static RecordSet2 LoadByIdInTransaction(Guid itemId, IDbTransaction transaction = null, IDbConnection connection = null)
        {
            logger.WarnFormat("Устаревший метод System_Console.{0}: использовать GetListByItemIdExt для получения списка", typeof(RecordQueries).Name);
            try
            {
                if (connection == null)
                {
                    connection = DbConnectionManager.Connection;
                }

                ChildItemTableAdapter adapter = new ChildItemTableAdapter(ref connection);
                if (transaction != null)
                {
                    adapter.Transaction = transaction;
                }

                if (transaction != null)
                {
                    adapter.DataAdapter.SelectCommand.Transaction = transaction;
                }

                var recordSet = new RecordSet2();
                adapter.DataAdapter.SelectCommand = ((AdapterBase)adapter).SelectCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, "p_item_id", RecordHelper.ToDbValue(itemId));
                adapter.DataAdapter.Fill(recordSet);
                return recordSet;
            }
            catch (Exception ex)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
                Exception exception = ex;
                throw new DataAccessException("Ошибка в методе GetListByItemId Items_Console.DS_Item", exception);
            }
        }

        /// <summary>
        /// Same query as LoadByIdInTransaction, but the caller must supply the connection. The
        /// RecordSet2 is returned typed as object.
        /// </summary>
        public static object LoadByIdOnConnection(Guid itemId, IDbConnection connection, IDbTransaction transaction = null)
        {
            logger.WarnFormat("Устаревший метод System_Console.{0}: использовать GetByIdExt для получения списка", typeof(RecordQueries).Name);
            try
            {
                ChildItemTableAdapter adapter = new ChildItemTableAdapter(ref connection);
                if (transaction != null)
                {
                    adapter.Transaction = transaction;
                }

                if (transaction != null)
                {
                    adapter.DataAdapter.SelectCommand.Transaction = transaction;
                }

                var recordSet = new RecordSet2();
                adapter.DataAdapter.SelectCommand = ((AdapterBase)adapter).SelectCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, "p_item_id", RecordHelper.ToDbValue(itemId));
                adapter.DataAdapter.Fill(recordSet);
                return recordSet;
            }
            catch (Exception ex)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
                Exception exception = ex;
                throw new DataAccessException("Ошибка в методе GetListByItemId Items_Console.DS_Item", exception);
            }
        }

        /// <summary>
        /// The same itemId value is bound to both p_item_id and p_app_id.
        /// </summary>
        public static RecordSet2 LoadByIdFiltered(Guid itemId)
        {
            try
            {
                ChildItemTableAdapter adapter = new ChildItemTableAdapter(ref DbConnectionManager.Connection);
                RecordSet2 recordSet = new RecordSet2();
                adapter.DataAdapter.SelectCommand = adapter.SelectCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, "p_item_id", RecordHelper.ToDbValue(itemId));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, "p_app_id", RecordHelper.ToDbValue(itemId));
                adapter.DataAdapter.Fill(recordSet);
                return recordSet;
            }
            catch (Exception ex)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
                Exception exception = ex;
                throw new DataAccessException("Ошибка в методе GetList Items_Console.DS_Item", exception);
            }
        }

        /// <summary>
        /// Returns a from the first row found, or an empty string when there is none. For example,
        /// no matching record gives "" rather than an exception.
        /// </summary>
        public static string GetNameById(Guid itemId, IDbTransaction transaction = null)
        {
            RecordSet2 recordSet = LoadByIdInTransaction(itemId, transaction, null);
            string result;
            if (recordSet.A.Rows.Count > 0)
            {
                result = recordSet.A[0].a;
            }
            else
            {
                result = string.Empty;
            }

            return result;
        }

        /// <summary>
        /// Gives the new row a fresh Guid in A before returning it, so its id exists before insert.
        /// </summary>
        public static RecordSet2.ProcedureTypeRecord CreateRow(RecordSet2 recordSet)
        {
            RecordSet2.ProcedureTypeRecord row = recordSet.A.H();
            row.A = Guid.NewGuid();
            return row;
        }

        /// <summary>
        /// Creates a copy of the sourceId record under a new id and returns that id. The copy gets
        /// the given name, the description and d set to true. E becomes sourceId when existrow.m()
        /// is true, otherwise E is copied from the source. The source must exist: with no rows,
        /// A[0] throws before any transaction begins, and Transaction?. then skips the rollback.
        /// The process lookup also runs before the transaction, so it does not see writes made
        /// inside it.
        /// </summary>
        public static Guid InsertPage(Guid sourceId, string name, string description)
        {
            ChildItemTableAdapter adapter = new ChildItemTableAdapter(ref DbConnectionManager.Connection);
            try
            {
                var tempSet = new RecordSet2();
                var newrow = CreateRow(tempSet);
                var existrow = LoadByIdInTransaction(sourceId, null, null).A[0];
                newrow.a = existrow.a;
                newrow.B = name;
                newrow.b = description;
                newrow.C = existrow.C;
                newrow.D = existrow.D;
                newrow.d = true;
                newrow.c = existrow.c;
                if (existrow.m())
                {
                    newrow.E = sourceId;
                }
                else
                {
                    newrow.E = existrow.E;
                }

                var processes = ProcessRepository.GetByIdInTransaction(sourceId, null);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
                // tempSet was created empty in this method, so row 0 of its Added changes below is
                // the row built here.
                tempSet.A.A(newrow);
                var newrow2 = (RecordSet2.ProcedureTypeRecord)tempSet.A.GetChanges(DataRowState.Added).Rows[0];
                var data = tempSet.A.GetChanges(DataRowState.Added);
                DbAdapterHelper.UpdateTable(adapter.DataAdapter, data);
                var guid = newrow2.A;
                foreach (var current in processes.A)
                {
                    // Fresh adapters are built on each pass and their commands joined to the outer
                    // transaction. Every procedure insert and action clone therefore commits or
                    // rolls back together with the copied record.
                    ProcedureAdapter procedureAdapter = new ProcedureAdapter(ref DbConnectionManager.Connection);
                    procedureAdapter.InsertCommand.Transaction = adapter.Transaction;
                    // guid2 is the id of the new procedure row, and the clone command below
                    // receives that same id.
                    var guid2 = Guid.NewGuid();
                    DbAdapterHelper.AddValueParameter(procedureAdapter.InsertCommand, "p_id", guid2);
                    DbAdapterHelper.AddValueParameter(procedureAdapter.InsertCommand, "p_item_id", guid);
                    DbAdapterHelper.AddValueParameter(procedureAdapter.InsertCommand, "p_app_id", sourceId);
                    DbAdapterHelper.AddValueParameter(procedureAdapter.InsertCommand, "p_field_id", current.A);
                    procedureAdapter.InsertCommand.ExecuteNonQuery();
                    var actionAdapter = new ProcedureActionAdapter(ref DbConnectionManager.Connection);
                    actionAdapter.CloneCommand.Transaction = adapter.Transaction;
                    DbAdapterHelper.AddValueParameter(actionAdapter.CloneCommand, "p_item_id", guid);
                    DbAdapterHelper.AddValueParameter(actionAdapter.CloneCommand, "p_id", guid2);
                    DbAdapterHelper.AddValueParameter(actionAdapter.CloneCommand, "p_app_id", sourceId);
                    DbAdapterHelper.AddValueParameter(actionAdapter.CloneCommand, "p_field_id", current.A);
                    actionAdapter.CloneCommand.ExecuteNonQuery();
                }

                adapter.Transaction.Commit();
                return guid;
            }
            catch (Exception ex)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
                Exception exception = ex;
                adapter.Transaction?.Rollback();
                throw new DataAccessException("Ошибка в методе Duplicate Items_Console.DS_Item", exception);
            }
        }

        /// <summary>
        /// Sends the Modified rows of every table in the RecordSet2, in a transaction it begins and
        /// commits. With no modified rows, GetChanges is null and only an empty commit happens.
        /// </summary>
        public static void SaveChanges(RecordSet2 recordSet)
        {
            ChildItemTableAdapter adapter = new ChildItemTableAdapter(ref DbConnectionManager.Connection);
            try
            {
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                var changes = recordSet.GetChanges(DataRowState.Modified);
                if (changes != null)
                {
                    adapter.DataAdapter.Update(changes);
                }
                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
                Exception exception = ex;
                adapter.Transaction.Rollback();
                throw new DataAccessException("Ошибка в методе Update Items_Console.DS_Item", exception);
            }
        }

        /// <summary>
        /// Deletes one record by p_item_id on the adapter's DeleteCommand, in a transaction it
        /// begins and commits.
        /// </summary>
        public static void DeletePage(Guid itemId)
        {
            ChildItemTableAdapter adapter = new ChildItemTableAdapter(ref DbConnectionManager.Connection);
            try
            {
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.DeleteCommand.Transaction = adapter.Transaction;
                DbAdapterHelper.AddValueParameter(adapter.DeleteCommand, "p_item_id", RecordHelper.ToDbValue(itemId));
                adapter.DeleteCommand.ExecuteNonQuery();
                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
                Exception exception = ex;
                adapter.Transaction.Rollback();
                throw new DataAccessException("Ошибка в методе Delete DS_Item", exception);
            }
        }
        
        /// <summary>
        /// Turns each loaded row whose d is false into a ProcedureCall holding the id text and B.
        /// For example, rows with d = false, true and false yield two pairs.
        /// </summary>
        public static List<object> ToObjectList()
        {
            var recordSet = LoadAllWithCommand();
            var objList = new List<object>();
            using (IEnumerator<RecordSet2.ProcedureTypeRecord> enumerator = recordSet.A.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var row = enumerator.Current;
                    if (!row.d)
                    {
                        var guid = row.A;
                        var pair = new ProcedureCall<string, string>(guid.ToString(), row.B);
                        objList.Add(pair);
                    }
                }
            }

            return objList;
        }

        /// <summary>
        /// Resolves an id by first checking every Guid derived from the RecordHelper.OwnershipType2
        /// values; a match returns without touching the database. Otherwise it runs the adapter's
        /// select-by-id scalar and returns that Guid.
        /// </summary>
        public static Guid ResolveId(Guid id)
        {
            foreach (var item in Enum.GetValues(typeof(RecordHelper.OwnershipType2)))
            {
                var itemId = RecordHelper.GetEnumGuid((RecordHelper.OwnershipType2)Conversions.ToInteger(item));
                if (itemId == id)
                    return itemId;
            }

            try
            {
                ChildItemTableAdapter adapter = new ChildItemTableAdapter(ref DbConnectionManager.Connection);
                using (IDbCommand command = adapter.CreateSelectByIdCommand(id))
                {
                    object value = command.ExecuteScalar();
                    // A missing row gives null or DBNull. The ArgumentException raised for it is
                    // caught just below and rethrown as DataAccessException like any other
                    // failure.
                    if (value == null || Information.IsDBNull(value))
                    {
                        throw new ArgumentException(string.Format("Item id ({0}) not found", id));
                    }

                    return (Guid)value;
                }
            }
            catch (Exception ex)
            {
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
                Exception exception = ex;

                throw new DataAccessException("Ошибка в методе CheckId Items_Console.DS_Item", exception);
            }
        }
    }
}
