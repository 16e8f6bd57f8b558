/*
 * Reads and writes rows of a DataExchangeSet through a DataExchangeAdapter, with one static method
 * per database operation. Each data method builds a fresh adapter on the given connection or on
 * DbConnectionManager.Connection. It then points the inner data adapter at one of the adapter's
 * prepared commands, adds an id or name parameter, and fills a new set, reads rows or executes the
 * command. Writes that receive no transaction open their own at ReadCommitted, commit on success
 * and roll back on failure; methods given a transaction leave commit and rollback to the caller.
 * Failures inside the try blocks are rethrown as DataAccessException with a StringTable message
 * and the original exception as inner exception.
 */
using App.Data2;
using App.Data4;
using App.Resources;
using DataSync;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using log4net;
using System;
using System.Collections.Generic;
using System.Data;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;

namespace AppointmentSync
{

    [ComVisible(true)]
    public class PictureService
    {

        protected static readonly ILog logger = LogManager.GetLogger(typeof(PictureService));

        public PictureService()
        {
        }

        /// <summary>
        /// Creates a detached row with the Entries table's schema and defaults; the row is not in
        /// the table until AddEntryRow is called, as InsertRecord does.
        /// </summary>
        public static DataExchangeSet.EntryRow GetRow(DataExchangeSet exchangeSet)
        {
            return exchangeSet.Entries.NewEntryRow();
        }
        /// <summary>
        /// When a transaction is passed in, the insert joins it and this method neither commits nor
        /// rolls back, so the caller can group several inserts atomically; without one, the method
        /// owns a ReadCommitted transaction on DbConnectionManager.Connection.
        /// </summary>
        public static void InsertRecord(Guid id, IDbTransaction transaction = null)
        {
            DataExchangeAdapter adapter = null;

            try
            {
                adapter = new DataExchangeAdapter(ref DbConnectionManager.Connection);

                if (transaction == null)
                {
                    adapter.Transaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    adapter.Transaction = transaction;
                }
                DataExchangeSet exchangeSet = new DataExchangeSet();
                DataExchangeSet.EntryRow row = PictureService.GetRow(exchangeSet);
                // Every flag starts false, SortOrder starts at 0 and Category is DB null, so only
                // the id tells the new entry apart.
                row.Id = id;
                row.IsVisible = false;
                row.IsActive = false;
                row.IsLocked = false;
                row.IsHidden = false;
                row.IsReadOnly = false;
                row.IsDeleted = false;
                row.SortOrder = 0;
                row.SetCategoryNull();
                // The insert command is enlisted in the active transaction before Update runs, so
                // the insert commits or rolls back with it.
                adapter.DataAdapter.InsertCommand.Transaction = adapter.Transaction;

                exchangeSet.Entries.AddEntryRow(row);

                // GetChanges(Added) on this fresh set returns just the one new row, so Update
                // issues a single insert.
                adapter.DataAdapter.Update(exchangeSet.GetChanges(DataRowState.Added));

                if (transaction == null)
                {
                    adapter.Transaction.Commit();
                }

            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);

                // A transaction supplied by the caller is left for the caller to roll back; only a
                // transaction begun here is undone.
                if (transaction == null && adapter != null)
                {
                    adapter.Transaction?.Rollback();
                }

                // Create a new exception with the desired message
                DataAccessException ex2 = new DataAccessException(StringTable.SessionCreateError(), ex);

                // Re-throw the exception with the custom message
                throw ex2;
            }
        }
        /// <summary>
        /// No parameters are added, so SecondaryCommand runs as stored and every row it returns
        /// fills the set.
        /// </summary>
        public static DataExchangeSet LoadAll()
        {
            try
            {
                DataExchangeAdapter adapter = new DataExchangeAdapter(ref DbConnectionManager.Connection);
                DataExchangeSet exchangeSet = new DataExchangeSet();
                adapter.DataAdapter.SelectCommand = adapter.SecondaryCommand;
                adapter.DataAdapter.Fill(exchangeSet);
                return exchangeSet;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);

                // Create a new exception with the desired message
                DataAccessException ex2 = new DataAccessException(StringTable.LoadAllError(), ex);

                throw ex2;
            }
        }
        /// <summary>
        /// Falls back to DbConnectionManager.Connection when connection is null; the id goes into
        /// the CachedString746 parameter of the adapter's SelectCommand after conversion by
        /// RecordHelper.ToDbValue.
        /// </summary>
        public static DataExchangeSet LoadById(Guid id, IDbConnection connection = null)
        {
            if (connection == null)
            {
                connection = DbConnectionManager.Connection;
            }
            try
            {
                DataExchangeAdapter adapter = new DataExchangeAdapter(ref connection);
                DataExchangeSet exchangeSet = new DataExchangeSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.CachedString746(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                adapter.DataAdapter.Fill(exchangeSet);
                return exchangeSet;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);

                // Create a new exception with the desired message
                DataAccessException ex2 = new DataAccessException(StringTable.LoadByIdError(), ex);

                throw ex2;
            }
        }
        public static DataExchangeSet LoadTop(Guid id, int count, IDbConnection connection = null)
        {
            if (connection == null)
            {
                connection = DbConnectionManager.Connection;
            }
            // The adapter is created outside the try block, so a failure in its constructor
            // reaches the caller unwrapped rather than as DataAccessException.
            DataExchangeAdapter adapter = new DataExchangeAdapter(ref connection);
            StringBuilder commandText = new StringBuilder(adapter.SelectCommand.CommandText);
            try
            {
                DataExchangeSet exchangeSet = new DataExchangeSet();
                // The clause argument is ten times count, so count 5 formats 50 into
                // TopRowsClause; checked arithmetic throws OverflowException for count above
                // 214748364, and the catch turns it into a DataAccessException.
                commandText.AppendLine(string.Format(StringTable.TopRowsClause(), checked(count * 10)));
                // The extended text is built from the adapter's SelectCommand text and written to
                // the data adapter's select command, and the id parameter is added to that same
                // command.
                adapter.DataAdapter.SelectCommand.CommandText = commandText.ToString();
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.CachedString746(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                adapter.DataAdapter.Fill(exchangeSet);
                return exchangeSet;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);

                // Create a new exception with the desired message
                DataAccessException ex2 = new DataAccessException(StringTable.LoadTopError(), ex);

                throw ex2;
            }
        }
        public static List<Guid> GetIds(Guid id, IDbConnection connection = null)
        {
            if (connection == null)
            {
                connection = DbConnectionManager.Connection;
            }
            // Created outside the try block, so a constructor failure here is not wrapped in
            // DataAccessException either.
            DataExchangeAdapter adapter = new DataExchangeAdapter(ref connection);
            try
            {
                List<Guid> ids = new List<Guid>();
                // The adapter's InsertCommand serves as the query here and runs directly through
                // ExecuteReader, which, unlike Fill, does not open the connection itself, so the
                // connection must already be open.
                adapter.DataAdapter.SelectCommand = adapter.InsertCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.CachedString746(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                using (IDataReader reader = adapter.DataAdapter.SelectCommand.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        // Only the first column is read, once per row; a DB null there makes
                        // GetGuid throw, which ends the loop and is wrapped below.
                        Guid value = reader.GetGuid(0);
                        ids.Add(value);
                    }
                }
                return ids;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);

                // Create a new exception with the desired message
                DataAccessException ex2 = new DataAccessException(StringTable.GetIdsError(), ex);

                throw ex2;
            }
        }
        /// <summary>
        /// The connection comes from RecordHelper.ResolveConnection using both arguments, and the
        /// command is enlisted in transaction, so the read sees rows written earlier in that same
        /// transaction; the command is disposed once the reader has finished.
        /// </summary>
        public static List<Guid> GetIdsInTransaction(Guid id, IDbConnection connection = null, IDbTransaction transaction = null)
        {
            IDbConnection activeConnection = RecordHelper.ResolveConnection(connection, transaction);
            try
            {
                List<Guid> ids = new List<Guid>();
                DataExchangeAdapter adapter = new DataExchangeAdapter(ref activeConnection);
                IDbCommand command = adapter.CreateProcedureListByManagerCommand(id);
                using (command)
                {
                    command.Transaction = transaction;
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            ids.Add(reader.GetGuid(0));
                        }
                    }
                }
                return ids;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);

                // Create a new exception with the desired message
                DataAccessException ex2 = new DataAccessException(string.Format(StringTable.GetIdsInTransactionError(), id), ex);

                throw ex2;
            }
        }
        public static DataExchangeSet LoadDetails(Guid id)
        {
            try
            {
                DataExchangeAdapter adapter = new DataExchangeAdapter(ref DbConnectionManager.Connection);
                DataExchangeSet exchangeSet = new DataExchangeSet();
                // The cast binds to AdapterBase's SelectCommand member, and the id goes under
                // LocalText649 rather than the CachedString746 name that LoadById uses.
                adapter.DataAdapter.SelectCommand = ((AdapterBase)adapter).SelectCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                adapter.DataAdapter.Fill(exchangeSet);
                return exchangeSet;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);

                // Create a new exception with the desired message
                DataAccessException ex2 = new DataAccessException(StringTable.LoadDetailsError(), ex);

                throw ex2;
            }
        }
        /// <summary>
        /// The adapter's UpdateCommand serves as the query here; a failure reports the same
        /// LoadDetailsError message as LoadDetails, so the two cannot be told apart by the message
        /// alone.
        /// </summary>
        public static DataExchangeSet LoadSummary(Guid id, IDbConnection connection = null)
        {
            DataExchangeSet exchangeSet;

            if (connection == null)
            {
                connection = DbConnectionManager.Connection;
            }
            try
            {
                DataExchangeAdapter adapter = new DataExchangeAdapter(ref connection);
                exchangeSet = new DataExchangeSet();
                adapter.DataAdapter.SelectCommand = adapter.UpdateCommand;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.CachedString746(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                adapter.DataAdapter.Fill(exchangeSet);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);

                // Create a new exception with the desired message
                DataAccessException ex2 = new DataAccessException(StringTable.LoadDetailsError(), ex);

                throw ex2;
            }

            return exchangeSet;
        }
        /// <summary>
        /// The adapter's DeleteCommand, given id under LocalText649, runs through ExecuteScalar on
        /// the shared connection, which must already be open.
        /// </summary>
        public static int CountRecords(Guid id)
        {
            try
            {
                DataExchangeAdapter adapter = new DataExchangeAdapter(ref DbConnectionManager.Connection);
                DbAdapterHelper.AddValueParameter(adapter.DeleteCommand, StringTable.LocalText649(), id);
                object result = RuntimeHelpers.GetObjectValue(adapter.DeleteCommand.ExecuteScalar());
                // A DB null result gives 0, and any other value is converted, so a scalar 7
                // returns 7; when the query returns no row, ExecuteScalar yields null, which is
                // not DBNull, and Conversions.ToInteger turns it into 0.
                if (!Information.IsDBNull(result))
                {
                    return Conversions.ToInteger(result);
                }
                return 0;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);

                // Create a new exception with the desired message
                DataAccessException ex2 = new DataAccessException(StringTable.CountRecordsError(), ex);

                throw ex2;
            }
        }
        /// <summary>
        /// Only rows in Modified state are sent; added and deleted rows in exchangeSet are left
        /// untouched.
        /// </summary>
        public static void UpdateRecords(DataExchangeSet exchangeSet)
        {
            DataExchangeAdapter adapter = null;
            try
            {
                adapter = new DataExchangeAdapter(ref DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                adapter.DataAdapter.UpdateCommand = ((AdapterBase)adapter).UpdateCommand;
                DataSet changes = exchangeSet.GetChanges(DataRowState.Modified);
                // GetChanges returns null when nothing was modified; then no update runs, but the
                // empty transaction is still committed.
                if (changes != null)
                {
                    adapter.DataAdapter.Update(changes);
                }
                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                if (adapter != null && adapter.Transaction != null)
                {
                    adapter.Transaction.Rollback();
                }

                // Create a new exception with the desired message
                DataAccessException ex2 = new DataAccessException(StringTable.UpdateRecordsError(), ex);

                throw ex2;
            }
        }
        /// <summary>
        /// Sets name on the row with id through the adapter's UpdateDataExchangeHash command in its
        /// own ReadCommitted transaction; the row count from ExecuteNonQuery is discarded, so an id
        /// that matches no row is not reported.
        /// </summary>
        public static void UpdateName(string name, Guid id)
        {
            DataExchangeAdapter adapter = null;
            try
            {
                adapter = new DataExchangeAdapter(ref DbConnectionManager.Connection);
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.DataAdapter.UpdateCommand = adapter.UpdateDataExchangeHash;
                adapter.DataAdapter.UpdateCommand.Transaction = adapter.Transaction;
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.NameParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(name)));
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.UpdateCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(id)));
                adapter.DataAdapter.UpdateCommand.ExecuteNonQuery();
                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                if (adapter != null && adapter.Transaction != null)
                {
                    adapter.Transaction.Rollback();
                }

                // Create a new exception with the desired message
                DataAccessException ex2 = new DataAccessException(StringTable.UpdateNameError(), ex);

                throw ex2;
            }
        }
        public static void UpdateDate(DateTime date, Guid id)
        {
            DataExchangeAdapter adapter = null;
            try
            {
                adapter = new DataExchangeAdapter(ref DbConnectionManager.Connection);
                // The date parameter is declared as DbType.DateTime with size 0 and source column
                // DateColumn, and its value is then set by late binding through the property named
                // by ParameterPropertyName.
                DbAdapterHelper.AddSizedParameter(adapter.UpdateFinishTime, StringTable.DateParameter(), DbType.DateTime, 0, StringTable.DateColumn());
                NewLateBinding.LateSetComplex(adapter.UpdateFinishTime.Parameters[StringTable.DateParameter()], null, StringTable.ParameterPropertyName(), new object[] { date }, null, null, false, true);
                DbAdapterHelper.AddValueParameter(adapter.UpdateFinishTime, StringTable.LocalText649(), id);
                // All three parameters are in place before the transaction is begun and attached
                // to the command.
                adapter.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.UpdateFinishTime.Transaction = adapter.Transaction;
                adapter.UpdateFinishTime.ExecuteNonQuery();
                adapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                if (adapter.Transaction != null)
                {
                    adapter.Transaction.Rollback();
                }

                // Create a new exception with the desired message
                DataAccessException ex2 = new DataAccessException(StringTable.UpdateDateError(), ex);

                throw ex2;
            }
        }
        /// <summary>
        /// Runs the adapter's by-id procedure command on the connection that ResolveConnection
        /// picks, inside the caller's transaction if one is given; nothing is committed or rolled
        /// back here, so with a transaction the effect lasts only once the caller commits.
        /// </summary>
        public static void RemoveRecord(Guid id, IDbConnection connection = null, IDbTransaction transaction = null)
        {
            IDbConnection activeConnection = RecordHelper.ResolveConnection(connection, transaction);
            try
            {
                DataExchangeAdapter adapter = new DataExchangeAdapter(ref activeConnection);
                IDbCommand command = adapter.CreateProcedureByIdCommand(id);
                command.Transaction = transaction;
                command.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);

                // Create a new exception with the desired message
                DataAccessException ex2 = new DataAccessException(string.Format(StringTable.SessionDisposeError(), id), ex);

                throw ex2;
            }
        }
    }
}
