/*
 * Reads and writes rows of the typed set CreditorRegistry.RecordSet3 through an
 * App.Data2.DocumentTableAdapter bound to the shared App.Data4.DbConnectionManager.Connection.
 * Every method builds a fresh adapter, points its inner DataAdapter at one of the adapter's
 * prepared commands, binds named values through DbAdapterHelper.AddValueParameter, then fills a
 * new RecordSet3 or executes the command directly. Insert and SetActive either join a caller's
 * transaction or open their own ReadCommitted one; Update and Delete always open their own, and
 * only a transaction a method opened is committed or rolled back there. Any exception inside a
 * method's try is rethrown as DataSync.DataAccessException carrying a StringTable message, with
 * the cause as inner exception. CreateRow is meant to precede Insert: it stamps a new Guid into
 * column A, and Insert returns that Guid.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Runtime.InteropServices;
using System.Windows;

namespace DataAccess
{
    [ComVisible(true)]
    public class RecordRepository4
    {
        /// <summary>
        /// One logger shared by all methods; GetById is the only method in this class that writes
        /// to it.
        /// </summary>
        static log4net.ILog log = AmaCore.LogFactory.A();

        /// <summary>
        /// Fills from the adapter's SecondaryCommand, with the parameter named by aBZ fixed to 5,
        /// the same literal that GetById, GetByIdFiltered, GetNextNumber and GetByIdWithParameters
        /// bind.
        /// </summary>
        public static CreditorRegistry.RecordSet3 GetAll()
        {
            try
            {
                // The connection field is passed by ref, so the adapter constructor receives the
                // static field itself and could reassign it for every later caller.
                App.Data2.DocumentTableAdapter adapter = new App.Data2.DocumentTableAdapter(ref App.Data4.DbConnectionManager.Connection);

                CreditorRegistry.RecordSet3 records = new CreditorRegistry.RecordSet3();

                // Replacing SelectCommand is confined to this call because the adapter is new each
                // time; the parameters added next land on whichever command was chosen here.
                adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;

                App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, App.Resources.StringTable.aBZ(), App.Data4.RecordHelper.ToDbValue(5));

                // When nothing matches, the returned set has an empty table rather than being
                // null.
                adapter.DataAdapter.Fill(records);

                return records;
            }
            catch (Exception ex)
            {
                throw new DataSync.DataAccessException(App.Resources.StringTable.aLz(), ex);
            }
        }

        /// <summary>
        /// No parameters are bound here; SelectAllForSearchCommand runs with whatever text and
        /// parameters the adapter already gives it.
        /// </summary>
        public static CreditorRegistry.RecordSet3 GetAllFromCommand()
        {
            try
            {
                App.Data2.DocumentTableAdapter adapter = new App.Data2.DocumentTableAdapter(ref App.Data4.DbConnectionManager.Connection);

                CreditorRegistry.RecordSet3 records = new CreditorRegistry.RecordSet3();

                adapter.DataAdapter.SelectCommand = adapter.SelectAllForSearchCommand;

                adapter.DataAdapter.Fill(records);

                return records;
            }
            catch (Exception ex)
            {
                throw new DataSync.DataAccessException(App.Resources.StringTable.aLz(), ex);
            }
        }

        public static CreditorRegistry.RecordSet3 GetById(Guid id)
        {
            // The warning, formatted with this class's name, is written on every call before any
            // database work, even when the query then succeeds.
            log.WarnFormat(App.Resources.StringTable.ue(), typeof(RecordRepository4).Name);

            try
            {
                App.Data2.DocumentTableAdapter adapter = new App.Data2.DocumentTableAdapter(ref App.Data4.DbConnectionManager.Connection);

                CreditorRegistry.RecordSet3 records = new CreditorRegistry.RecordSet3();

                // The cast picks the SelectCommand declared on DataSync.AdapterBase, and the id is
                // bound under aaP; GetByIdFiltered and later methods use adapter.SelectCommand
                // without the cast and bind the id under LocalText649.
                adapter.DataAdapter.SelectCommand = ((DataSync.AdapterBase)adapter).SelectCommand;

                App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, App.Resources.StringTable.aaP(), App.Data4.RecordHelper.ToDbValue(id));

                App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, App.Resources.StringTable.aBZ(), App.Data4.RecordHelper.ToDbValue(5));

                adapter.DataAdapter.Fill(records);

                return records;
            }
            catch (Exception ex)
            {
                throw new DataSync.DataAccessException(App.Resources.StringTable.aBw(), ex);
            }
        }

        /// <summary>
        /// Same query as GetById, but the caller supplies the aBZ value instead of 5, and nothing
        /// is logged.
        /// </summary>
        public static CreditorRegistry.RecordSet3 GetByIdAndKind(Guid id, int kind)
        {
            try
            {
                App.Data2.DocumentTableAdapter adapter = new App.Data2.DocumentTableAdapter(ref App.Data4.DbConnectionManager.Connection);

                CreditorRegistry.RecordSet3 records = new CreditorRegistry.RecordSet3();

                adapter.DataAdapter.SelectCommand = ((DataSync.AdapterBase)adapter).SelectCommand;

                App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, App.Resources.StringTable.aaP(), App.Data4.RecordHelper.ToDbValue(id));

                App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, App.Resources.StringTable.aBZ(), App.Data4.RecordHelper.ToDbValue(kind));

                adapter.DataAdapter.Fill(records);

                return records;
            }
            catch (Exception ex)
            {
                throw new DataSync.DataAccessException(App.Resources.StringTable.aBw(), ex);
            }
        }

        /// <summary>
        /// A null or empty filter leaves the command text unchanged; otherwise the filter is
        /// wrapped between the aau() and aB() strings and appended to it.
        /// </summary>
        public static CreditorRegistry.RecordSet3 GetByIdFiltered(Guid id, string filter = "")
        {
            try
            {
                App.Data2.DocumentTableAdapter adapter = new App.Data2.DocumentTableAdapter(ref App.Data4.DbConnectionManager.Connection);

                CreditorRegistry.RecordSet3 records = new CreditorRegistry.RecordSet3();

                adapter.DataAdapter.SelectCommand = adapter.SelectCommand;

                if (!string.IsNullOrEmpty(filter))
                {
                    IDbCommand command = adapter.DataAdapter.SelectCommand;

                    // For filter "X" the text becomes original + aau() + "X" + aB(); this happens
                    // before parameters are bound, and those bindings do not depend on the text.
                    command.CommandText = command.CommandText + App.Resources.StringTable.aau() + filter + App.Resources.StringTable.aB();
                }

                App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, App.Resources.StringTable.LocalText649(), App.Data4.RecordHelper.ToDbValue(id));

                App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, App.Resources.StringTable.aBZ(), App.Data4.RecordHelper.ToDbValue(5));

                adapter.DataAdapter.Fill(records);

                return records;
            }
            catch (Exception ex)
            {
                throw new DataSync.DataAccessException(App.Resources.StringTable.alA(), ex);
            }
        }

        /// <summary>
        /// The enum is cast to int before ToDbValue, so the numeric value of status is bound;
        /// omitting it binds ValueKind.C.
        /// </summary>
        public static CreditorRegistry.RecordSet3 GetByIdAndStatus(Guid id, App.Data4.RecordHelper.ValueKind status = App.Data4.RecordHelper.ValueKind.C)
        {
            // The adapter is built outside the try, so an exception from its constructor reaches
            // the caller without the DataAccessException wrapper.
            App.Data2.DocumentTableAdapter adapter = new App.Data2.DocumentTableAdapter(ref App.Data4.DbConnectionManager.Connection);

            try
            {
                CreditorRegistry.RecordSet3 records = new CreditorRegistry.RecordSet3();

                adapter.DataAdapter.SelectCommand = adapter.SelectCommand;

                App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, App.Resources.StringTable.LocalText649(), App.Data4.RecordHelper.ToDbValue(id));

                App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, App.Resources.StringTable.aBZ(), App.Data4.RecordHelper.ToDbValue((int)status));

                adapter.DataAdapter.Fill(records);

                return records;
            }
            catch (Exception ex)
            {
                throw new DataSync.DataAccessException(App.Resources.StringTable.alA(), ex);
            }
        }

        public static CreditorRegistry.RecordSet3.RecordRow CreateRow(CreditorRegistry.RecordSet3 records)
        {
            // The caller must pass the same set later to Insert, which reads the Added rows of
            // records.A.
            CreditorRegistry.RecordSet3.RecordRow row = records.A.I();

            row.A = Guid.NewGuid();

            return row;
        }

        /// <summary>
        /// With a caller transaction, the insert joins it and this method neither commits nor rolls
        /// back; without one, it commits on success and rolls back on failure.
        /// </summary>
        public static Guid Insert(CreditorRegistry.RecordSet3 records, IDbTransaction transaction = null)
        {
            App.Data2.DocumentTableAdapter adapter = new App.Data2.DocumentTableAdapter(ref App.Data4.DbConnectionManager.Connection);

            try
            {
                if (transaction == null)
                {
                    adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    adapter.Transaction = transaction;
                }

                // Only InsertCommand is enlisted, since only added rows are sent.
                adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;

                // GetChanges returns a copy holding just the Added rows, so UpdateTable works on
                // that copy and row states in records are left as they were.
                CreditorRegistry.RecordSet3.RecordTable added = (CreditorRegistry.RecordSet3.RecordTable)records.A.GetChanges(DataRowState.Added);

                App.Data4.DbAdapterHelper.UpdateTable(adapter.DataAdapter, added);

                // Because records itself was not changed, asking again still finds the added rows;
                // with several added rows only the first row's id is returned.
                CreditorRegistry.RecordSet3.RecordRow row = (CreditorRegistry.RecordSet3.RecordRow)records.A.GetChanges(DataRowState.Added).Rows[0];

                if (transaction == null)
                {
                    adapter.Transaction.Commit();
                }

                return row.A;
            }
            catch (Exception ex)
            {
                if (transaction == null)
                {
                    // The null check covers a failed BeginTransaction, which leaves Transaction
                    // unset.
                    adapter.Transaction?.Rollback();
                }

                throw new DataSync.DataAccessException(App.Resources.StringTable.aBx(), ex);
            }
        }

        /// <summary>
        /// Always runs in its own ReadCommitted transaction; only rows in the Modified state
        /// anywhere in the set are sent, through UpdateCommand alone.
        /// </summary>
        public static void Update(CreditorRegistry.RecordSet3 records)
        {
            // Declared outside the try so the catch can still reach it; the null-conditional calls
            // cover a constructor or BeginTransaction that threw.
            App.Data2.DocumentTableAdapter adapter = null;

            try
            {
                adapter = new App.Data2.DocumentTableAdapter(ref App.Data4.DbConnectionManager.Connection);

                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);

                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;

                adapter.DataAdapter.Update(records.GetChanges(DataRowState.Modified));

                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                adapter?.Transaction?.Rollback();

                throw new DataSync.DataAccessException(App.Resources.StringTable.aBY(), ex);
            }
        }

        /// <summary>
        /// Runs DeleteCommand directly with the id under aaP; the affected-row count is ignored, so
        /// an id with no row still commits without error.
        /// </summary>
        public static void Delete(Guid id)
        {
            App.Data2.DocumentTableAdapter adapter = null;

            try
            {
                adapter = new App.Data2.DocumentTableAdapter(ref App.Data4.DbConnectionManager.Connection);

                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);

                ((DataSync.AdapterBase)adapter).DeleteCommand.Transaction = adapter.Transaction;

                App.Data4.DbAdapterHelper.AddValueParameter(((DataSync.AdapterBase)adapter).DeleteCommand, App.Resources.StringTable.aaP(), App.Data4.RecordHelper.ToDbValue(id));

                ((DataSync.AdapterBase)adapter).DeleteCommand.ExecuteNonQuery();

                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                adapter?.Transaction?.Rollback();

                throw new DataSync.DataAccessException(App.Resources.StringTable.aBy(), ex);
            }
        }

        /// <summary>
        /// Fills using the adapter's InsertCommand as the select, with the id bound under aJr.
        /// </summary>
        public static Guid FindId(Guid id)
        {
            try
            {
                App.Data2.DocumentTableAdapter adapter = new App.Data2.DocumentTableAdapter(ref App.Data4.DbConnectionManager.Connection);

                CreditorRegistry.RecordSet3 records = new CreditorRegistry.RecordSet3();

                adapter.DataAdapter.SelectCommand = adapter.InsertCommand;

                App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, App.Resources.StringTable.aJr(), App.Data4.RecordHelper.ToDbValue(id));

                adapter.DataAdapter.Fill(records);

                // Guid.Empty is returned when records.A.g equals 0; otherwise the result is column
                // A of the first row.
                if (records.A.g == 0)
                {
                    return Guid.Empty;
                }
                else
                {
                    return records.A[0].A;
                }
            }
            catch (Exception ex)
            {
                throw new DataSync.DataAccessException(App.Resources.StringTable.ala(), ex);
            }
        }

        /// <summary>
        /// Runs SelectLastMailNumberCommand directly with ExecuteScalar, without routing it through
        /// DataAdapter.
        /// </summary>
        public static long GetNextNumber(Guid id)
        {
            long result;

            try
            {
                App.Data2.DocumentTableAdapter adapter = new App.Data2.DocumentTableAdapter(ref App.Data4.DbConnectionManager.Connection);

                // Here the raw Guid is bound, not the ToDbValue form used elsewhere.
                App.Data4.DbAdapterHelper.AddValueParameter(adapter.SelectLastMailNumberCommand, App.Resources.StringTable.LocalText649(), id);

                App.Data4.DbAdapterHelper.AddValueParameter(adapter.SelectLastMailNumberCommand, App.Resources.StringTable.aBZ(), App.Data4.RecordHelper.ToDbValue(5));

                // A null result when no row comes back is passed to Convert.ToInt64, which returns
                // 0 for null, so the result is 1.
                object lastNumber = adapter.SelectLastMailNumberCommand.ExecuteScalar();

                try
                {
                    // A stored last value of 41 gives 42; DBNull gives 1.
                    if (Convert.IsDBNull(lastNumber))
                    {
                        result = 1L;
                    }
                    else
                    {
                        // At long.MaxValue the checked addition throws OverflowException; that and
                        // any failed conversion are caught below and turned into 1.
                        result = checked(Convert.ToInt64(lastNumber) + 1L);
                    }
                }
                catch (Exception)
                {
                    result = 1L;
                }
            }
            catch (Exception ex)
            {
                throw new DataSync.DataAccessException(App.Resources.StringTable.aBz(), ex);
            }

            return result;
        }

        /// <summary>
        /// The id and the fixed 5 are always bound; extra parameters and the condition are applied
        /// only when condition is non-empty.
        /// </summary>
        public static CreditorRegistry.RecordSet3 GetByIdWithParameters(Guid id, string condition, System.Collections.ArrayList parameters)
        {
            App.Data2.DocumentTableAdapter adapter;

            CreditorRegistry.RecordSet3 records;

            try
            {
                adapter = new App.Data2.DocumentTableAdapter(ref App.Data4.DbConnectionManager.Connection);

                records = new CreditorRegistry.RecordSet3();

                adapter.DataAdapter.SelectCommand = adapter.SelectCommand;

                App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, App.Resources.StringTable.LocalText649(), App.Data4.RecordHelper.ToDbValue(id));

                App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, App.Resources.StringTable.aBZ(), App.Data4.RecordHelper.ToDbValue(5));

                if (!string.IsNullOrEmpty(condition))
                {
                    // Each item must be an IDbDataParameter or the cast in the foreach throws; a
                    // null list with a non-empty condition also throws, and both are wrapped
                    // below. A SqlParameter already held by another command's collection is
                    // rejected on Add.
                    foreach (IDbDataParameter parameter in parameters)
                    {
                        adapter.DataAdapter.SelectCommand.Parameters.Add(parameter);
                    }

                    // Every occurrence of uN() in the condition is replaced with un() before the
                    // condition is appended verbatim to the command text.
                    condition = condition.Replace(App.Resources.StringTable.uN(), App.Resources.StringTable.un());

                    IDbCommand command = adapter.DataAdapter.SelectCommand;
                    command.CommandText = command.CommandText + condition;
                }

                adapter.DataAdapter.Fill(records);

                return records;
            }
            catch (Exception ex)
            {
                throw new DataSync.DataAccessException(App.Resources.StringTable.alA(), ex);
            }
        }

        /// <summary>
        /// Follows Insert's transaction rule: joins a caller's transaction, or opens, commits and
        /// rolls back its own.
        /// </summary>
        public static void SetActive(Guid id, bool active, IDbTransaction transaction = null)
        {
            App.Data2.DocumentTableAdapter adapter = new App.Data2.DocumentTableAdapter(ref App.Data4.DbConnectionManager.Connection);

            try
            {
                if (transaction == null)
                {
                    adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    adapter.Transaction = transaction;
                }

                // Swapping UpdateCommand touches only this fresh adapter, so other calls keep the
                // default update command.
                adapter.DataAdapter.UpdateCommand = adapter.UpdateHasPinnedFileCommand;

                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;

                // The flag is bound under VH and the id under aaP, then the command runs directly
                // instead of through DataAdapter.Update.
                App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, App.Resources.StringTable.VH(), App.Data4.RecordHelper.ToDbValue(active));

                App.Data4.DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, App.Resources.StringTable.aaP(), App.Data4.RecordHelper.ToDbValue(id));

                adapter.DataAdapter.UpdateCommand.ExecuteNonQuery();

                if (transaction == null)
                {
                    adapter.Transaction.Commit();
                }
            }
            catch (Exception ex)
            {
                if (transaction == null)
                {
                    adapter.Transaction?.Rollback();
                }

                throw new DataSync.DataAccessException(App.Resources.StringTable.Vh(), ex);
            }
        }
    }
}
