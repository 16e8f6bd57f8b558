/*
 * Reads and writes entry rows through an EntryDbSession opened on the shared
 * DbConnectionManager.Connection, using static methods only. Each load picks a select command,
 * binds its parameter and fills a fresh EntryDataSet with the session's data adapter; most loads
 * then rebuild each row's DisplayName from its base name and up to three details. Writes and the
 * transactional load either start their own ReadCommitted transaction, commit it and roll it back
 * on failure, or join a caller's transaction and leave commit and rollback to the caller. Failures
 * caught here are rethrown as DataAccessException, with a message from StringTable and the
 * original exception as the inner one.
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
    /// <summary>
    /// Exposed to COM; every member that does work is static, so an instance created through the
    /// public constructor holds no state.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class EntryStore
    {
        /// <summary>
        /// Shared logger, used only by LoadLogged, which warns on every call.
        /// </summary>
        private static ILog Log = LogFactory.GetLogger();

        public EntryStore()
        {
        }

        /// <summary>
        /// Loads every entry that the session's SecondaryCommand returns, with no parameter, and
        /// formats display names before returning the set.
        /// </summary>
        public static EntryDataSet LoadAll()
        {
            try
            {
                var session = new EntryDbSession(ref DbConnectionManager.Connection);
                var entries = new EntryDataSet();
                session.DataAdapter.SelectCommand = session.SecondaryCommand;
                session.DataAdapter.Fill(entries);
                FormatDisplayNames(entries);
                return entries;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.LoadAllEntriesError(), ex);
            }
        }

        /// <summary>
        /// Loads the entries matching key through GetByKeyCommand; as in the other loads, the key
        /// passes through RecordHelper.ToDbValue before it is bound.
        /// </summary>
        public static EntryDataSet LoadByKey(Guid key)
        {
            try
            {
                var session = new EntryDbSession(ref DbConnectionManager.Connection);
                var entries = new EntryDataSet();
                session.DataAdapter.SelectCommand = session.GetByKeyCommand();
                DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(key)));
                session.DataAdapter.Fill(entries);
                FormatDisplayNames(entries);
                return entries;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.LoadEntriesError(), ex);
            }
        }

        /// <summary>
        /// Runs the same kind of query as LoadByKey, but through GetByKeyForTransactionCommand and
        /// inside a transaction. With outerTransaction null, this method owns a new ReadCommitted
        /// transaction: it commits after the fill and rolls back on failure. With a caller's
        /// transaction it neither commits nor rolls back, so the caller decides the outcome.
        /// </summary>
        public static EntryDataSet LoadByKeyTx(Guid key, IDbTransaction outerTransaction = null)
        {
            IDbTransaction transaction = null;
            try
            {
                var session = new EntryDbSession(ref DbConnectionManager.Connection);
                if (outerTransaction == null)
                {
                    transaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    transaction = outerTransaction;
                }

                var entries = new EntryDataSet();
                session.DataAdapter.SelectCommand = session.GetByKeyForTransactionCommand();
                // Enlists the select in whichever transaction was chosen, so the fill runs inside
                // it.
                session.DataAdapter.SelectCommand.Transaction = transaction;
                DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(key)));
                session.DataAdapter.Fill(entries);
                if (outerTransaction == null)
                {
                    transaction.Commit();
                }

                // Formatting happens after the commit; it only changes rows already in memory and
                // has no effect on the transaction.
                FormatDisplayNames(entries);
                return entries;
            }
            catch (Exception ex)
            {
                if (outerTransaction == null)
                {
                    // The null-conditional call covers the case where BeginTransaction itself
                    // failed, which leaves transaction null.
                    transaction?.Rollback();
                }

                throw new DataAccessException(StringTable.LoadEntriesError(), ex);
            }
        }

        /// <summary>
        /// Returns only the first row from GetFirstCommand, or null when the fill yields no rows.
        /// Display names are formatted for all filled rows before the first one is taken.
        /// </summary>
        public static EntryDataSet.EntryRow LoadFirst(Guid key)
        {
            try
            {
                var session = new EntryDbSession(ref DbConnectionManager.Connection);
                var entries = new EntryDataSet();
                session.DataAdapter.SelectCommand = session.GetFirstCommand();
                DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, StringTable.FirstEntryParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(key)));
                session.DataAdapter.Fill(entries);
                FormatDisplayNames(entries);
                if (entries.Entries.Count > 0)
                {
                    return entries.Entries[0];
                }

                return null;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.LoadFirstEntryError(), ex);
            }
        }

        /// <summary>
        /// Loads the entries whose parent matches parentKey. Unlike the other loads, it does not
        /// format display names, so DisplayName keeps whatever the fill put there.
        /// </summary>
        public static EntryDataSet LoadChildEntries(Guid parentKey)
        {
            try
            {
                var entries = new EntryDataSet();
                var session = new EntryDbSession(ref DbConnectionManager.Connection);
                session.DataAdapter.SelectCommand = session.GetChildrenCommand();
                DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, StringTable.ParentEntryParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(parentKey)));
                session.DataAdapter.Fill(entries);
                return entries;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.LoadChildEntriesError(), ex);
            }
        }

        /// <summary>
        /// Creates a detached row with a fresh Guid as its Id. The row is not added to
        /// entries.Entries, so the caller must add it before SaveNew can find it among the added
        /// rows.
        /// </summary>
        public static EntryDataSet.EntryRow CreateRow(EntryDataSet entries)
        {
            var row = entries.Entries.NewEntryRow();
            row.Id = Guid.NewGuid();
            return row;
        }

        /// <summary>
        /// Inserts the added rows of entries.Entries and returns the Id of the first of them; with
        /// several added rows, only one id comes back. Transactions work as in LoadByKeyTx: its own
        /// ReadCommitted transaction when outerTransaction is null, otherwise the caller's.
        /// </summary>
        public static Guid SaveNew(EntryDataSet entries, IDbTransaction outerTransaction = null)
        {
            // The session is created before the try, so an exception from its constructor escapes
            // without being wrapped in DataAccessException.
            var session = new EntryDbSession(ref DbConnectionManager.Connection);
            try
            {
                if (outerTransaction == null)
                {
                    session.Transaction = session.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    session.Transaction = outerTransaction;
                }

                session.DataAdapter.InsertCommand.Transaction = session.Transaction;
                DbAdapterHelper.UpdateTable((IDataAdapter)session.DataAdapter, entries.Entries.GetChanges(DataRowState.Added));
                // A second GetChanges call builds a new copy of the added rows. Its first row
                // carries the Id set when the row was created, and that is the value returned.
                var row = (EntryDataSet.EntryRow)entries.Entries.GetChanges(DataRowState.Added).Rows[0];
                if (outerTransaction == null)
                {
                    session.Transaction.Commit();
                }

                return row.Id;
            }
            catch (Exception ex)
            {
                if (outerTransaction == null)
                {
                    session.Transaction?.Rollback();
                }

                throw new DataAccessException(StringTable.InsertEntryError(), ex);
            }
        }

        /// <summary>
        /// Sends only modified rows through the update command, inside a new ReadCommitted
        /// transaction; added and deleted rows are ignored. When nothing is modified, GetChanges
        /// returns null, the update is skipped and the empty transaction is still committed.
        /// </summary>
        public static void SaveChanges(EntryDataSet entries)
        {
            EntryDbSession session = null;
            try
            {
                session = new EntryDbSession(ref DbConnectionManager.Connection);
                session.Transaction = session.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                session.DataAdapter.UpdateCommand.Transaction = session.Transaction;
                var changes = entries.GetChanges(DataRowState.Modified);
                if (changes != null)
                {
                    session.DataAdapter.Update(changes);
                }
                session.Transaction.Commit();
            }
            catch (Exception ex)
            {
                session.Transaction.Rollback();
                throw new DataAccessException(StringTable.UpdateEntryError(), ex);
            }
        }

        /// <summary>
        /// Deletes one entry by key in its own ReadCommitted transaction, but first checks, in that
        /// same transaction, that DataSetLoader2.HasRecordB finds nothing for the key.
        /// </summary>
        public static void DeleteEntry(Guid key)
        {
            EntryDbSession session = null;
            try
            {
                session = new EntryDbSession(ref DbConnectionManager.Connection);
                session.Transaction = session.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                if (DataSetLoader2.HasRecordB(key, session.Transaction))
                {
                    // This exception is caught below: the transaction is rolled back and the
                    // caller receives a DataAccessException whose inner exception carries the
                    // in-use message.
                    throw new Exception(StringTable.EntryInUseMessage());
                }

                ((AdapterBase)session).DeleteCommand.Transaction = session.Transaction;
                // Sets the delete parameter through late binding, using a property name taken from
                // StringTable, to the key converted by RecordHelper.ToDbValue.
                NewLateBinding.LateSetComplex(((AdapterBase)session).DeleteCommand.Parameters[StringTable.EntryIdParameter()], null, StringTable.ParameterPropertyName(), new object[] { RecordHelper.ToDbValue(key) }, null, null, false, true);
                ((AdapterBase)session).DeleteCommand.ExecuteNonQuery();
                session.Transaction.Commit();
            }
            catch (Exception ex)
            {
                session.Transaction.Rollback();
                throw new DataAccessException(StringTable.DeleteEntryError(), ex);
            }
        }

        /// <summary>
        /// Loads entries through the session's base SelectCommand, with the key bound to the
        /// logged-entry parameter. A warning naming this class is logged on every call, before the
        /// query runs.
        /// </summary>
        public static EntryDataSet LoadLogged(Guid key)
        {
            Log.WarnFormat(StringTable.LoadWarningFormat(), typeof(EntryStore).Name);
            EntryDbSession session = null;
            try
            {
                session = new EntryDbSession(ref DbConnectionManager.Connection);
                var entries = new EntryDataSet();
                session.DataAdapter.SelectCommand = ((AdapterBase)session).SelectCommand;
                DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, StringTable.LoggedEntryParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(key)));
                session.DataAdapter.Fill(entries);
                FormatDisplayNames(entries);
                return entries;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.LoadLoggedEntriesError(), ex);
            }
        }

        /// <summary>
        /// Loads the entries matching name through GetByNameCommand and formats their display
        /// names.
        /// </summary>
        public static EntryDataSet LoadByName(string name)
        {
            try
            {
                var session = new EntryDbSession(ref DbConnectionManager.Connection);
                var entries = new EntryDataSet();
                session.DataAdapter.SelectCommand = session.GetByNameCommand();
                DbAdapterHelper.AddValueParameter(session.DataAdapter.SelectCommand, StringTable.NameParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(name)));
                session.DataAdapter.Fill(entries);
                FormatDisplayNames(entries);
                return entries;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.LoadEntriesByNameError(), ex);
            }
        }

        /// <summary>
        /// Rebuilds DisplayName for each row in place: it starts from BaseName, then appends the
        /// first, second and third details in that order through AppendPart.
        /// </summary>
        private static void FormatDisplayNames(EntryDataSet entries)
        {
            foreach (var entry in entries.Entries)
            {
                entry.DisplayName = entry.BaseName;
                AppendPart(entry, entry.FirstDetail);
                AppendPart(entry, entry.SecondDetail);
                AppendPart(entry, entry.ThirdDetail);
            }
        }

        /// <summary>
        /// Appends part to DisplayName and puts the StringTable separator in front only when both
        /// part and the current DisplayName are non-empty. With BaseName X and details empty, Y and
        /// Z, the result is X, separator, Y, separator, Z. With an empty BaseName and first detail
        /// A, the result starts with A and has no leading separator.
        /// </summary>
        private static void AppendPart(EntryDataSet.EntryRow entry, string part)
        {
            if (!string.IsNullOrEmpty(part) & !string.IsNullOrEmpty(entry.DisplayName))
            {
                entry.DisplayName = entry.DisplayName + StringTable.LocalText487();
            }

            // An empty part adds nothing, so skipped details leave no stray separators.
            entry.DisplayName = entry.DisplayName + part;
        }

        /// <summary>
        /// Returns the next sequence number for key: the scalar from GetMaxSequenceCommand plus
        /// one, or 1 when the scalar is DBNull. A maximum of 41 gives 42. At long.MaxValue, the
        /// checked addition throws OverflowException, which is wrapped like any other failure.
        /// </summary>
        public static long NextSequence(Guid key)
        {
            try
            {
                var session = new EntryDbSession(ref DbConnectionManager.Connection);
                DbAdapterHelper.AddValueParameter(session.GetMaxSequenceCommand(), StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(key)));
                var value = RuntimeHelpers.GetObjectValue(session.GetMaxSequenceCommand().ExecuteScalar());
                if (value == (object)DBNull.Value)
                {
                    return 1L;
                }

                return checked(Conversions.ToLong(value) + 1L);
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.NextSequenceError(), ex);
            }
        }

        /// <summary>
        /// Reports whether the count query finds anything for number, key and loggedKey; if
        /// loggedKey is omitted, Guid.Empty is bound. Any non-zero count returns true, not only a
        /// count of 1.
        /// </summary>
        public static bool HasEntry(long number, Guid key, Guid loggedKey = default)
        {
            try
            {
                var session = new EntryDbSession(ref DbConnectionManager.Connection);
                DbAdapterHelper.AddValueParameter(session.GetCountCommand(), StringTable.NumberParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(number)));
                DbAdapterHelper.AddValueParameter(session.GetCountCommand(), StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(key)));
                DbAdapterHelper.AddValueParameter(session.GetCountCommand(), StringTable.LoggedEntryParameter(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(loggedKey)));
                return Conversions.ToLong(session.GetCountCommand().ExecuteScalar()) != 0L;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.CheckEntryError(), ex);
            }
        }

        public static void PrepareTransaction(EntryDataSet entries, CreditorRegistryDataSet registry, IDbTransaction transaction)
        {
            var session = new EntryDbSession(ref DbConnectionManager.Connection);
            ((AdapterBase)session).InsertCommand.Transaction = transaction;
        }
    }
}
