/*
 * Rebuilds the serialized debtor list and its hash that are stored on manager rows after debtors
 * are edited, and saves the edited debtor rows together with the changed manager rows in one
 * transaction. SaveModifiedRecords reloads all debtors, managers and manager links, rebuilds every
 * manager, and saves through the shared DbConnectionManager connection. SaveWithDemandRecords
 * rebuilds only the managers reached through links of the modified debtors, then saves on a fresh
 * connection and retries certain connection and locking errors. Both paths set Column34 and
 * Column35 from one SerializeRecords call, so the hash always matches the stored text.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using GARTARO.DBHelpers;
using AmaCore;
using App.Data;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using log4net;

namespace DataSync
{
    [ComVisible(true)]
    public class DocumentSync
    {
        private static readonly ILog Log = LogManager.GetLogger(typeof(DocumentSync));

        public DocumentSync()
        {
        }

        /// <summary>
        /// Returns early when no row is in the Modified state, so added or deleted rows alone
        /// trigger no save.
        /// </summary>
        public static void SaveModifiedRecords(DebtorTable debtors)
        {
            LogModifiedRows(debtors);
            DataTable changes = debtors.Debtors.GetChanges(DataRowState.Modified);
            if (changes == null || changes.Rows.Count == 0)
                return;
            DebtorTable allDebtors = LoadDebtors();
            // The edited rows are merged over the freshly loaded ones, so the rebuilt content
            // reflects the unsaved edits.
            allDebtors.Merge((DataSet)debtors);
            ManagerLinkDataSet links = LoadManagerLinks();
            // Every manager is rebuilt below, including ones whose debtors did not change.
            ManagerDataSet managers = DebtorRepository2.LoadAll((IDbTransaction)null);
            ApplyDemandResults(managers, allDebtors, links);
            SaveChanges(debtors, managers);
        }

        public static void SaveWithDemandRecords(DebtorTable debtors)
        {
            LogModifiedRows(debtors);
            DataTable changes = debtors.Debtors.GetChanges(DataRowState.Modified);
            if (changes == null || changes.Rows.Count == 0)
                return;

            // processedIds stops a linked debtor id from being rebuilt twice when several modified
            // debtors link to it; an id is added only after a manager is found, so an id with no
            // manager is loaded again each time it appears.
            HashSet<Guid> processedIds = new HashSet<Guid>();
            ManagerDataSet managers = new ManagerDataSet();
            using (IDbConnection connection = DbConnectionUtils.GetConnectionByConfig())
            {
                connection.Open();
                foreach (DebtorTable.DebtorRow debtor in debtors.Debtors.Where(row => row.RowState == DataRowState.Modified))
                {
                    Guid[] linkedIds = GuidLinkStore.GetLinkedIds(debtor.Id, connection);
                    foreach (Guid linkedId in linkedIds)
                    {
                        if (processedIds.Contains(linkedId))
                            continue;
                        DebtorTable linkedDebtors = DebtorRepository.LoadDebtorDataCore(linkedId, true, connection, (IDbTransaction)null);
                        // Adds the edited debtor rows so the content built for the linked manager
                        // includes the unsaved changes.
                        linkedDebtors.Merge(new DataRow[] { debtors.Debtors.FindById(debtor.Id) });
                        // Also merges other modified rows, but only those whose id is already in
                        // the loaded table, so no unrelated debtor enters this manager's content.
                        linkedDebtors.Merge(debtors.Debtors.Where(row => row.RowState == DataRowState.Modified && linkedDebtors.Debtors.FindById(row.Id) != null).Cast<DataRow>().ToArray());
                        ManagerDataSet linkedManagers = DebtorRepository2.LoadByDebtor(linkedId, connection);
                        // Only the first manager row returned for the linked debtor is rebuilt and
                        // added to the batch that gets saved.
                        ManagerDataSet.ManagerRow manager = linkedManagers.Managers.FirstOrDefault();
                        if (manager != null)
                        {
                            ApplyResult(manager, linkedDebtors);
                            managers.Merge((DataSet)linkedManagers, true);
                            processedIds.Add(linkedId);
                        }
                    }
                }
            }

            // The connection used for loading is closed by this point; the save opens its own.
            SaveWithRetry(debtors, managers);
        }

        /// <summary>
        /// Makes at most four attempts: a failure on attempt 3 rethrows because attempt &gt;=
        /// maxRetries, so the loop bound of maxRetries + 1 is never reached. Because the adapters
        /// update the copies made by GetChanges, the source rows stay Modified and each retry
        /// resends the same changes.
        /// </summary>
        private static void SaveWithRetry(DebtorTable debtors, ManagerDataSet managers)
        {
            int maxRetries = 3;
            for (int attempt = 0; attempt <= maxRetries + 1; attempt++)
            {
                try
                {
                    SaveOnNewConnection(debtors, managers);
                }
                catch (DataAccessException ex)
                {
                    // A DataAccessException with no inner exception is never retried; other
                    // exception types are not caught here at all.
                    if (attempt >= maxRetries || ex.InnerException == null)
                        throw;
                    Exception inner = ex.InnerException;
                    // OleDb errors are retried only for a lost connection or a row blocked by
                    // another user; any other inner error goes through the PG helpers, which check
                    // the outer exception for a connection that must restart or a reader opened by
                    // another thread.
                    if (inner is OleDbException)
                    {
                        bool connectionLost = DbErrorHelper.IsOleDbInternetConnectionLost(inner);
                        bool blocked = DbErrorHelper.IsOleDbBlockedByAnotherUser(inner);
                        if (!connectionLost && !blocked)
                            throw;
                    }
                    else
                    {
                        bool shouldRestart = DbErrorHelper.IsPGConnectionShouldRestart(ex);
                        bool readerOpened = DbErrorHelper.IsPGDataReaderOpenedByAnotherThread(ex);
                        if (!shouldRestart && !readerOpened)
                            throw;
                    }
                    // Waits two seconds before the next attempt.
                    Thread.Sleep(2000);
                    continue;
                }
                // Reached only after a successful save.
                break;
            }
        }

        public static void ApplyResult(ManagerDataSet.ManagerRow manager, DebtorTable debtors)
        {
            string hash = string.Empty;
            string content = BuildResult(manager, debtors, ref hash);
            manager.Column34 = hash;
            manager.Column35 = content;
        }

        /// <summary>
        /// manager is not read; the result covers every row in debtors. Records are sorted before
        /// serializing because the hash is taken over the serialized text, and any change of order
        /// gives a different hash.
        /// </summary>
        public static string BuildResult(ManagerDataSet.ManagerRow manager, DebtorTable debtors, ref string hash)
        {
            RecordList records = new RecordList();
            records.Items = new ArrayList();
            foreach (DebtorTable.DebtorRow debtor in debtors.Debtors)
            {
                DebtorRecord record = new DebtorRecord(debtor.LastName, debtor.Code, debtor.Id);
                records.Items.Add(record);
            }
            records.Items.Sort(new GuidComparer());
            return SerializeRecords(records, ref hash);
        }

        /// <summary>
        /// Writes debtor rows and manager rows on the shared connection in one ReadCommitted
        /// transaction; any failure rolls both back and is rethrown as DataAccessException.
        /// </summary>
        private static void SaveChanges(DebtorTable debtors, ManagerDataSet managers)
        {
            IDbTransaction transaction = null;
            try
            {
                transaction = DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                ProcedureAdapter procedureAdapter = new ProcedureAdapter(ref DbConnectionManager.Connection);
                procedureAdapter.DataAdapter.UpdateCommand.Transaction = transaction;
                procedureAdapter.DataAdapter.Update(debtors.GetChanges(DataRowState.Modified));
                RecordAdapter recordAdapter = new RecordAdapter(ref DbConnectionManager.Connection);
                recordAdapter.DataAdapter.UpdateCommand.Transaction = transaction;
                recordAdapter.DataAdapter.Update(managers.GetChanges(DataRowState.Modified));
                transaction.Commit();
            }
            catch (Exception ex)
            {
                if (transaction != null)
                    transaction.Rollback();
                throw new DataAccessException(StringTable.aIT(), ex);
            }
        }

        /// <summary>
        /// Opens and disposes its own connection on each call, so every attempt from SaveWithRetry
        /// starts fresh. Each table is updated only when it has modified rows, and the caught
        /// exception becomes the InnerException that SaveWithRetry inspects.
        /// </summary>
        private static void SaveOnNewConnection(DebtorTable debtors, ManagerDataSet managers)
        {
            using (IDbConnection connection = DbConnectionUtils.GetConnectionByConfig())
            {
                IDbTransaction transaction = null;
                try
                {
                    connection.Open();
                    transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted);
                    // A local variable is needed because the adapter constructors take the
                    // connection by ref.
                    IDbConnection adapterConnection;
                    if (debtors.GetChanges(DataRowState.Modified) != null)
                    {
                        adapterConnection = connection;
                        ProcedureAdapter procedureAdapter = new ProcedureAdapter(ref adapterConnection);
                        procedureAdapter.DataAdapter.UpdateCommand.Transaction = transaction;
                        procedureAdapter.DataAdapter.Update(debtors.GetChanges(DataRowState.Modified));
                    }
                    if (managers.GetChanges(DataRowState.Modified) != null)
                    {
                        adapterConnection = connection;
                        RecordAdapter recordAdapter = new RecordAdapter(ref adapterConnection);
                        recordAdapter.DataAdapter.UpdateCommand.Transaction = transaction;
                        recordAdapter.DataAdapter.Update(managers.GetChanges(DataRowState.Modified));
                    }
                    transaction.Commit();
                }
                catch (Exception ex)
                {
                    if (transaction != null)
                        transaction.Rollback();
                    throw new DataAccessException(StringTable.aIT(), ex);
                }
            }
        }

        /// <summary>
        /// A manager's debtor ids are taken from the link rows whose ManagerId equals the manager's
        /// Column01; a manager with no links gets the content and hash of an empty list.
        /// </summary>
        public static void ApplyDemandResults(ManagerDataSet managers, DebtorTable debtors, ManagerLinkDataSet links)
        {
            foreach (ManagerDataSet.ManagerRow manager in managers.Managers)
            {
                string hash = string.Empty;
                // ToArray runs the filter once, instead of again for each debtor row tested in
                // BuildResultForIds.
                IEnumerable<Guid> debtorIds = links.ManagerLinks
                    .Where(link => link.ManagerId == manager.Column01)
                    .Select(link => link.DebtorId)
                    .ToArray();
                string content = BuildResultForIds(ref hash, debtors, debtorIds);
                manager.Column34 = hash;
                manager.Column35 = content;
            }
        }

        private static string BuildResultForIds(ref string hash, DebtorTable debtors, IEnumerable<Guid> debtorIds)
        {
            RecordList records = new RecordList() { Items = new ArrayList() };
            foreach (DebtorTable.DebtorRow debtor in debtors.Debtors.Where(row => debtorIds.Contains(row.Id)))
            {
                DebtorRecord record = new DebtorRecord(debtor.LastName, debtor.Code, debtor.Id);
                records.Items.Add(record);
            }
            records.Items.Sort(new GuidComparer());
            return SerializeRecords(records, ref hash);
        }

        /// <summary>
        /// The hash is the lowercase hex MD5 of the UTF-8 bytes of the XML after the string
        /// replacement but before StringCodec encoding, so it describes the plain text and not the
        /// encoded value returned.
        /// </summary>
        private static string SerializeRecords(RecordList records, ref string hash)
        {
            string xml = CommonHelpers.SerializeToXml(records, typeof(RecordList));
            xml = xml.Replace(StringTable.aIN(), StringTable.aIn());
            hash = CommonHelpers.Md5HexLower(Encoding.UTF8.GetBytes(xml.ToCharArray()));
            return StringCodec.Encode(xml);
        }

        /// <summary>
        /// Logs every row in Debtors whatever its state, with null name parts and a null Inn
        /// written as empty strings.
        /// </summary>
        public static void LogModifiedRows(DebtorTable debtors)
        {
            foreach (DebtorTable.DebtorRow debtor in debtors.Debtors)
            {
                string lastName = debtor.IsLastNameNull() ? string.Empty : debtor.LastName;
                string firstName = debtor.IsFirstNameNull() ? string.Empty : debtor.FirstName;
                string middleName = debtor.IsMiddleNameNull() ? string.Empty : debtor.MiddleName;
                string inn = debtor.IsInnNull() ? string.Empty : debtor.Inn;
                Log.InfoFormat(StringTable.aIt(), new object[] { lastName, firstName, middleName, inn });
            }
        }

        /// <summary>
        /// Loads all debtors with the query from StringTable on the shared connection, rethrowing
        /// failures as DataAccessException.
        /// </summary>
        private static DebtorTable LoadDebtors()
        {
            ProcedureAdapter adapter = new ProcedureAdapter(ref DbConnectionManager.Connection);
            try
            {
                DebtorTable debtors = new DebtorTable();
                string query = StringTable.aRd();
                adapter.DataAdapter.SelectCommand = ((AdapterBase)adapter).CreateCommand2(query);
                adapter.DataAdapter.Fill(debtors);
                return debtors;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.aIw(), ex);
            }
        }

        /// <summary>
        /// Same loading pattern as LoadDebtors, for the manager link table.
        /// </summary>
        private static ManagerLinkDataSet LoadManagerLinks()
        {
            ManagerAdapter adapter = new ManagerAdapter(ref DbConnectionManager.Connection);
            try
            {
                ManagerLinkDataSet links = new ManagerLinkDataSet();
                string query = StringTable.aRE();
                adapter.DataAdapter.SelectCommand = ((AdapterBase)adapter).CreateCommand2(query);
                adapter.DataAdapter.Fill(links);
                return links;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.aIw(), ex);
            }
        }
    }
}
