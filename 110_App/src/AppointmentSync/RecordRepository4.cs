/*
 * Reads and writes action-document link rows through a ProcedureActionAdapter on the shared
 * DbConnectionManager connection. Each fetch method points the adapter's DataAdapter at one of the
 * adapter's commands, binds Guid parameters and fills a new ActionDocumentDataSet. Each write
 * method opens its own ReadCommitted transaction, runs one command and commits. Failures inside
 * each method's try block are rethrown as a DataAccessException after the VB error state is set.
 * TryAddRecord combines these pieces: it checks a page lookup and the existing links before
 * calling InsertRecord, and reports duplicates through its ref message.
 */
using System;
using System.Data;
using System.Linq;
using System.Runtime.InteropServices;
using App.Data2;
using App.Data4;
using App.Resources;
using DataAccess;
using DataSync;
using Microsoft.VisualBasic.CompilerServices;

namespace AppointmentSync
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class RecordRepository4
    {
        public static ActionDocumentDataSet FetchRecords(Guid aa)
        {
            try
            {
                ProcedureActionAdapter adapter = new ProcedureActionAdapter(ref DbConnectionManager.Connection);
                var records = new ActionDocumentDataSet();
                // The DataAdapter fills from whatever command is assigned as its SelectCommand, so
                // each fetch method picks its query by assigning a different adapter command here.
                adapter.DataAdapter.SelectCommand = adapter.SelectCommand;
                // No transaction is assigned in this method; the only filter is aa under the VX
                // parameter.
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.VX(), aa);
                adapter.DataAdapter.Fill(records);
                return records;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.vb(), ex);
            }
        }

        public static ActionDocumentDataSet FetchRecordsWithTransaction(Guid aa, Guid ab)
        {
            // Begun before the try block, so a failure to start the transaction propagates
            // unwrapped, and the catch never sees a null transaction.
            var transaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
            try
            {
                ProcedureActionAdapter adapter = new ProcedureActionAdapter(ref DbConnectionManager.Connection);
                adapter.Transaction = transaction;
                var records = new ActionDocumentDataSet();
                // The adapter's InsertCommand serves as the query here, bound to aa and ab under
                // the same VX and VW names that InsertRecord uses for writing.
                adapter.DataAdapter.SelectCommand = adapter.InsertCommand;
                adapter.DataAdapter.SelectCommand.Transaction = transaction;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.VX(), aa);
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.VW(), ab);
                adapter.DataAdapter.Fill(records);
                // Committing after the fill ends the transaction; the rows already loaded into
                // records stay there, since a DataSet holds its data apart from the connection.
                transaction.Commit();
                return records;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception = ex;
                transaction.Rollback();
                throw new DataAccessException(StringTable.vb(), exception);
            }
        }

        /// <summary>
        /// Filters by aa under vC through SelectByDocumentIdCommand; a caller that already holds a
        /// transaction on the shared connection passes it as ab so the query runs inside it.
        /// </summary>
        public static ActionDocumentDataSet FetchRecordsForOwner(Guid aa, IDbTransaction ab = null)
        {
            try
            {
                ProcedureActionAdapter adapter = new ProcedureActionAdapter(ref DbConnectionManager.Connection);
                var records = new ActionDocumentDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectByDocumentIdCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.vC(), aa);
                if (ab != null)
                {
                    adapter.DataAdapter.SelectCommand.Transaction = ab;
                }
                adapter.DataAdapter.Fill(records);
                return records;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.vb(), ex);
            }
        }

        public static ActionDocumentDataSet FetchFilteredRecords(Guid aa, Guid ab)
        {
            try
            {
                ProcedureActionAdapter adapter = new ProcedureActionAdapter(ref DbConnectionManager.Connection);
                var records = new ActionDocumentDataSet();
                // The adapter's UpdateCommand serves as the query, filtered by both aa under VX
                // and ab under vC.
                adapter.DataAdapter.SelectCommand = adapter.UpdateCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.VX(), aa);
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.vC(), ab);
                adapter.DataAdapter.Fill(records);
                return records;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.vb(), ex);
            }
        }

        public static ActionDocumentDataSet FetchAllRecords()
        {
            try
            {
                ProcedureActionAdapter adapter = new ProcedureActionAdapter(ref DbConnectionManager.Connection);
                var records = new ActionDocumentDataSet();

                // No parameters are bound, so every row this command returns is loaded into the
                // data set.
                adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
                adapter.DataAdapter.Fill(records);
                return records;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                throw new DataAccessException(StringTable.vb(), ex);
            }
        }

        /// <summary>
        /// ad defaults to false and is bound under vc; TryAddRecord passes true. Each Guid and the
        /// flag go through RecordHelper.ToDbValue before binding.
        /// </summary>
        public static void InsertRecord(Guid aa, Guid ab, Guid ac, bool ad = false)
        {
            var adapter = default(ProcedureActionAdapter);
            try
            {
                adapter = new ProcedureActionAdapter(ref DbConnectionManager.Connection);
                // The transaction is stored on the adapter so the catch block can reach it for
                // rollback.
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                ((AdapterBase)adapter).InsertCommand.Transaction = adapter.Transaction;
                DbAdapterHelper.AddValueParameter(((AdapterBase)adapter).InsertCommand, StringTable.VX(), RecordHelper.ToDbValue(aa));
                DbAdapterHelper.AddValueParameter(((AdapterBase)adapter).InsertCommand, StringTable.VW(), RecordHelper.ToDbValue(ab));
                DbAdapterHelper.AddValueParameter(((AdapterBase)adapter).InsertCommand, StringTable.vC(), RecordHelper.ToDbValue(ac));
                DbAdapterHelper.AddValueParameter(((AdapterBase)adapter).InsertCommand, StringTable.vc(), RecordHelper.ToDbValue(ad));
                ((AdapterBase)adapter).InsertCommand.ExecuteNonQuery();
                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception = ex;
                if (adapter != null && adapter.Transaction != null)
                {
                    adapter.Transaction.Rollback();
                }
                throw new DataAccessException(StringTable.vD(), exception);
            }
        }

        /// <summary>
        /// Runs the adapter's DeleteCommand with the same three keys InsertRecord binds under VX,
        /// VW and vC, in its own committed transaction.
        /// </summary>
        public static void UpdateRecord(Guid aa, Guid ab, Guid ac)
        {
            var adapter = default(ProcedureActionAdapter);
            try
            {
                adapter = new ProcedureActionAdapter(ref DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                ((AdapterBase)adapter).DeleteCommand.Transaction = adapter.Transaction;
                DbAdapterHelper.AddValueParameter(((AdapterBase)adapter).DeleteCommand, StringTable.VX(), RecordHelper.ToDbValue(aa));
                DbAdapterHelper.AddValueParameter(((AdapterBase)adapter).DeleteCommand, StringTable.VW(), RecordHelper.ToDbValue(ab));
                DbAdapterHelper.AddValueParameter(((AdapterBase)adapter).DeleteCommand, StringTable.vC(), RecordHelper.ToDbValue(ac));
                ((AdapterBase)adapter).DeleteCommand.ExecuteNonQuery();
                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception exception = ex;
                // adapter is still null if its constructor threw, and its Transaction is null if
                // BeginTransaction threw, so there is no transaction to roll back.
                if (adapter != null && adapter.Transaction != null)
                {
                    adapter.Transaction.Rollback();
                }
                throw new DataAccessException(StringTable.vd(), exception);
            }
        }

        /// <summary>
        /// Returns true only when the page lookup for ac finds at least one item and no link for aa
        /// and ab already has SourceId equal to ac. On a duplicate, message receives the text and
        /// nothing is written. When no pages are found, it returns false and leaves message unchanged.
        /// </summary>
        public static bool TryAddRecord(Guid aa, Guid ab, Guid ac, ref string message)
        {
            // The filter holds ac as Key so its methods can serve as predicates for LongCount and
            // Where below.
            var filter = new KeyFilter();
            filter.Key = ac;
            // Fetched before the page check, so this query and its commit run even when the method
            // then returns false.
            var records = FetchRecordsWithTransaction(aa, ab);
            bool added = false;
            if (PageGateway.LoadPagesById(filter.Key).A.j > 0)
            {
                // Counts links in the first fetch whose SourceId equals ac; any match sets the vE
                // text and skips the insert.
                if (records.Documents.LongCount(filter.IsSameKey) > 0L)
                {
                    message = StringTable.vE();
                }
                else if (FetchRecordsWithTransaction(aa, ab).Documents.Where(filter.IsSameKeyInTable).Count() > 0)
                {
                    // Reached only when the first fetch had no match; a second fetch for the same
                    // aa and ab is tested with IsSameKeyInTable, and a match sets the ve text
                    // instead.
                    message = StringTable.ve();
                }
                else
                {
                    // InsertRecord opens and commits its own transaction, separate from the two
                    // the fetches used, so the checks and the insert do not share one transaction.
                    InsertRecord(aa, ab, filter.Key, true);
                    added = true;
                }
            }
            return added;
        }

        /// <summary>
        /// Both predicates test link.SourceId against the same Key, set once from ac before any
        /// lookup.
        /// </summary>
        sealed class KeyFilter
        {
            public Guid Key;
            internal bool IsSameKey(ActionDocumentDataSet.ContractLink link)
            {
                return link.SourceId == Key;
            }

            internal bool IsSameKeyInTable(ActionDocumentDataSet.ContractLink link)
            {
                return link.SourceId == Key;
            }
        }
    }
}
