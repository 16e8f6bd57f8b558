/*
 * Reads and writes suggestion rows through SuggestionAdapter on the shared DbConnectionManager
 * connection. Without a transaction argument, each write method begins its own ReadCommitted
 * transaction, commits it, and rolls it back on failure. With one, it enlists in that transaction
 * and leaves commit and rollback to the caller. Every database failure is rethrown as
 * DataAccessException with the original as its inner exception.
 */
using System;
using System.Data;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using App.Data;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using Microsoft.VisualBasic.CompilerServices;

namespace DataSync
{
    [ComVisible(true)]
    public class RecordRepository2
    {
        public RecordRepository2()
        {
        }

        /// <summary>
        /// Only rows in the Added state are written, through DbAdapterHelper.UpdateTable; modified
        /// or deleted rows in the same table are ignored here.
        /// </summary>
        public static void InsertDataSet(SuggestionDataSet dataSet, IDbTransaction transaction = null)
        {
            SuggestionAdapter adapter = new SuggestionAdapter(DbConnectionManager.Connection);
            try
            {
                if (transaction == null)
                {
                    adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                    adapter.Transaction = transaction;
                adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;
                DbAdapterHelper.UpdateTable((IDataAdapter)adapter.DataAdapter, dataSet.Suggestions.GetChanges(DataRowState.Added));
                if (transaction == null)
                    adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                // Rollback runs only when this method opened the transaction. A transaction
                // supplied by the caller is left for the caller to roll back.
                if (transaction == null)
                {
                    IDbTransaction current = adapter.Transaction;
                    current?.Rollback();
                }
                throw new DataAccessException(StringTable.aRa(), ex);
            }
        }

        public static SuggestionDataSet LoadAll()
        {
            SuggestionDataSet result;
            try
            {
                SuggestionAdapter adapter = new SuggestionAdapter(DbConnectionManager.Connection);
                SuggestionDataSet dataSet = new SuggestionDataSet();
                // The adapter's SecondaryCommand serves as the select, and unlike the other
                // methods this one opens the connection when it is closed.
                adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
                if (adapter.Connection.State == ConnectionState.Closed)
                    adapter.Connection.Open();
                adapter.DataAdapter.Fill(dataSet);
                result = dataSet;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.aRB(), ex);
            }

            return result;
        }

        public static SuggestionDataSet LoadById(Guid id)
        {
            SuggestionDataSet result;
            try
            {
                SuggestionAdapter adapter = new SuggestionAdapter(DbConnectionManager.Connection);
                SuggestionDataSet dataSet = new SuggestionDataSet();
                // The adapter's UpdateCommand serves as the select command here, with the id added
                // as a Guid parameter; the result holds whatever rows that command returns.
                adapter.DataAdapter.SelectCommand = adapter.UpdateCommand;
                DbAdapterHelper.AddParameter(adapter.DataAdapter.SelectCommand, StringTable.aRb(), (object)id, DbType.Guid);
                adapter.DataAdapter.Fill(dataSet);
                result = dataSet;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.aRC(), ex);
            }

            return result;
        }

        public static void UpdateDataSet(SuggestionDataSet dataSet, IDbTransaction transaction = null)
        {
            SuggestionAdapter adapter = new SuggestionAdapter(DbConnectionManager.Connection);
            try
            {
                if (transaction == null)
                {
                    adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                    adapter.Transaction = transaction;
                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                DataSet actualDataSet = (DataSet)dataSet;
                // Only modified rows are sent, and GetChanges gives null when there are none; an
                // own transaction is then still begun and committed with nothing written.
                DataSet changes = actualDataSet.GetChanges(DataRowState.Modified);
                if (changes != null)
                    adapter.DataAdapter.Update(changes);
                if (transaction == null)
                    adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                if (transaction == null)
                {
                    IDbTransaction current = adapter.Transaction;
                    current?.Rollback();
                }
                throw new DataAccessException(StringTable.aRa(), ex);
            }
        }

        public static void DeleteById(Guid id, IDbTransaction transaction = null)
        {
            SuggestionAdapter adapter = new SuggestionAdapter(DbConnectionManager.Connection);
            try
            {
                if (transaction == null)
                {
                    adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                    adapter.Transaction = transaction;
                adapter.DataAdapter.DeleteCommand.Transaction = adapter.Transaction;
                DbAdapterHelper.AddParameter(adapter.DataAdapter.DeleteCommand, StringTable.aRb(), (object)id, DbType.Guid);
                // The number of affected rows is not checked, so an id with no row causes no error
                // here.
                adapter.DataAdapter.DeleteCommand.ExecuteNonQuery();
                if (transaction == null)
                    adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                if (transaction == null)
                {
                    IDbTransaction current = adapter.Transaction;
                    current?.Rollback();
                }
                throw new DataAccessException(StringTable.ao(), ex);
            }
        }

        /// <summary>
        /// The row is created detached and is not added to dataSet.Suggestions; a new Guid is set
        /// through late binding on the member named by the StringTable entry, and the caller must
        /// add the row itself.
        /// </summary>
        public static SuggestionDataSet.SuggestionRow CreateRecord(SuggestionDataSet dataSet)
        {
            object row = dataSet.Suggestions.NewSuggestionRow();
            NewLateBinding.LateSet(row, (Type)null, StringTable.aRc(), new object[1] { (object)Guid.NewGuid() }, (string[])null, (Type[])null);
            return (SuggestionDataSet.SuggestionRow)row;
        }

        public static bool Exists(Guid id)
        {
            SuggestionAdapter adapter = new SuggestionAdapter(DbConnectionManager.Connection);
            try
            {
                // The adapter's InsertCommand is run as a scalar query with the id parameter.
                DbAdapterHelper.AddParameter(adapter.InsertCommand, StringTable.aRb(), (object)id, DbType.Guid);
                object value = RuntimeHelpers.GetObjectValue(adapter.InsertCommand.ExecuteScalar());
                // DBNull means false; any other value goes through Conversions.ToBoolean, so a
                // numeric result counts as true when nonzero.
                if (value == DBNull.Value)
                    return false;
                return Conversions.ToBoolean(value);
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.aRD(), ex);
            }
        }
    }
}
