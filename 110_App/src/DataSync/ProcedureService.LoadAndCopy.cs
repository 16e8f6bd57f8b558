/*
 * Loads manager-procedure datasets through RegistryAdapter in several ways, answers yes/no
 * questions about a procedure, and copies or archives a procedure. Each loader picks one of the
 * adapter's prepared commands as the select command, binds the procedure id, and fills a fresh
 * ManagerProcedureDataSet. The existence checks build on LoadInTransaction or LoadDetailed.
 * CopyProcedure runs a long fixed sequence of private copy helpers inside one ReadCommitted
 * transaction, and they share an id map, a registry dataset and a DebtAccount. ArchiveProcedure
 * commits a close update first and only then tries to move the procedure's document folder. Nearly
 * every failure is rethrown wrapped in DataAccessException.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Security;
using GARTARO.EFRSB.DB.DAO;
using GARTARO.EFRSB.DB.Datasets;
using AmaCore;
using App.Data;
using App.Data2;
using App.Data4;
using App.Resources;
using Contacts;
using CreditorRegistry;
using DataAccess;
using DataAccess2;
using Microsoft.VisualBasic.CompilerServices;

namespace DataSync
{
    public partial class ProcedureService
    {
        /// <summary>
        /// Fills a dataset using the adapter's SelectByManProcCommand. A null connection falls back
        /// to the shared DbConnectionManager.Connection. The command is enlisted in the transaction
        /// only when one is given. Start and end are logged at warn level. Any failure, including a
        /// failed Fill, is rethrown as DataAccessException with the original as inner exception.
        /// </summary>
        public static ManagerProcedureDataSet LoadProcedure(Guid procedureId, IDbConnection connection, IDbTransaction transaction)
        {
            if (connection == null)
            {
                connection = DbConnectionManager.Connection;
            }
            // The start message is logged before the try block, so it is written even if building
            // the adapter then fails.
            AuditLogger.WarnFormat(StringTable.amv(), typeof(ProcedureService).Name, procedureId);
            try
            {
                RegistryAdapter adapter = new RegistryAdapter(ref connection);
                ManagerProcedureDataSet result = new ManagerProcedureDataSet();
                // The adapter's DataAdapter runs whichever command is assigned as SelectCommand,
                // so the right query must be assigned before the parameter is bound and Fill is
                // called.
                adapter.DataAdapter.SelectCommand = adapter.SelectByManProcCommand;
                if (transaction != null)
                {
                    adapter.DataAdapter.SelectCommand.Transaction = transaction;
                }
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(procedureId)));
                adapter.DataAdapter.Fill(result);
                AuditLogger.WarnFormat(StringTable.amW(), typeof(ProcedureService).Name, procedureId);
                return result;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.amV(), ex);
            }
        }

        /// <summary>
        /// Returns true when LoadInTransaction yields no rows in table A that match the filter
        /// expression; it runs outside any transaction on the shared connection.
        /// </summary>
        public static bool IsMissing(Guid procedureId)
        {
            try
            {
                // DataTable.Select returns an array, so a length of zero or less means no row
                // matched the filter.
                return LoadInTransaction(procedureId, null, null).A.Select(StringTable.aIW()).Length <= 0;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.amV(), ex);
            }
        }

        /// <summary>
        /// Loads through the adapter's InsertCommand object, used as the select command, then calls
        /// UpdateStatuses on the filled set before returning it. A null connection falls back to
        /// the shared one. No transaction is attached.
        /// </summary>
        public static ManagerProcedureDataSet LoadDetailed(Guid procedureId, IDbConnection connection = null)
        {
            Log.DebugFormat(StringTable.amw(), procedureId);
            if (connection == null)
            {
                connection = DbConnectionManager.Connection;
            }
            try
            {
                RegistryAdapter adapter = new RegistryAdapter(ref connection);
                ManagerProcedureDataSet result = new ManagerProcedureDataSet();
                adapter.DataAdapter.SelectCommand = adapter.InsertCommand;
                // The parameter is added to adapter.InsertCommand directly; this is the same
                // object just assigned as SelectCommand, so Fill sees it.
                DbAdapterHelper.AddValueParameter(adapter.InsertCommand, StringTable.CachedString746(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(procedureId)));
                adapter.DataAdapter.Fill(result);
                Log.Debug(StringTable.amX());
                // Statuses are updated only after Fill completes; callers receive the set after
                // that step.
                UpdateStatuses(result);
                Log.DebugFormat(StringTable.amx(), procedureId);
                return result;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.amV(), ex);
            }
        }

        /// <summary>
        /// Works like LoadDetailed but lets the caller choose the command. When asShortDataSet is
        /// false InsertCommand is used; when it is true UpdateCommand replaces it. The id is bound
        /// to whichever command ended up as SelectCommand.
        /// </summary>
        public static ManagerProcedureDataSet LoadWithCommand(Guid enforcementProcedureId, bool asShortDataSet, IDbConnection connection = null)
        {
            Log.DebugFormat(StringTable.amw(), enforcementProcedureId);
            if (connection == null)
            {
                connection = DbConnectionManager.Connection;
            }
            try
            {
                RegistryAdapter adapter = new RegistryAdapter(ref connection);
                ManagerProcedureDataSet result = new ManagerProcedureDataSet();
                adapter.DataAdapter.SelectCommand = adapter.InsertCommand;
                if (asShortDataSet)
                {
                    adapter.DataAdapter.SelectCommand = adapter.UpdateCommand;
                }
                // The parameter is bound only after the command choice, so it lands on the command
                // that Fill will actually run.
                DbAdapterHelper.AddValueParameter(adapter.DataAdapter.SelectCommand, StringTable.CachedString746(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(enforcementProcedureId)));
                adapter.DataAdapter.Fill(result);
                Log.Debug(StringTable.amX());
                UpdateStatuses(result);
                Log.DebugFormat(StringTable.amx(), enforcementProcedureId);
                return result;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.amV(), ex);
            }
        }

        /// <summary>
        /// Loads with LoadDetailed, then hands the flag and the loaded set to ResolveDocumentSet
        /// and returns that result. LoadDetailed's own DataAccessException is wrapped again here.
        /// </summary>
        public static ManagerProcedureDataSet LoadFiltered(Guid enforcementProcedureId, bool asShortDataSet, IDbConnection connection = null)
        {
            try
            {
                ManagerProcedureDataSet enforcements = LoadDetailed(enforcementProcedureId, connection);
                return ResolveDocumentSet(asShortDataSet, enforcements);
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.amV(), ex);
            }
        }

        /// <summary>
        /// Fills a dataset using the adapter's DeleteCommand as the select command. Both
        /// transaction and connection are optional: a null connection falls back to the shared one,
        /// and a null transaction leaves the command unenlisted. IsMissing, HasRows and LoadMerged
        /// build on this loader.
        /// </summary>
        public static ManagerProcedureDataSet LoadInTransaction(Guid procedureId, IDbTransaction transaction = null, IDbConnection connection = null)
        {
            try
            {
                if (connection == null)
                {
                    connection = DbConnectionManager.Connection;
                }
                RegistryAdapter adapter = new RegistryAdapter(ref connection);
                ManagerProcedureDataSet result = new ManagerProcedureDataSet();
                adapter.DataAdapter.SelectCommand = adapter.DeleteCommand;
                if (transaction != null)
                {
                    adapter.DataAdapter.SelectCommand.Transaction = transaction;
                }
                DbAdapterHelper.AddValueParameter(adapter.DeleteCommand, StringTable.vf(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(procedureId)));
                adapter.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.amV(), ex);
            }
        }

        /// <summary>
        /// Binds both ids to SelectByDeptorProcCommand and fills a new dataset on the shared
        /// connection. The connection is passed by reference, so the adapter constructor is able to
        /// assign to the shared field.
        /// </summary>
        public static ManagerProcedureDataSet LoadByPair(Guid procedureId, Guid enforceProcedureId)
        {
            try
            {
                RegistryAdapter adapter = new RegistryAdapter(ref DbConnectionManager.Connection);
                ManagerProcedureDataSet result = new ManagerProcedureDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectByDeptorProcCommand;
                // Two parameters are added in a fixed order: enforceProcedureId first, then
                // procedureId.
                DbAdapterHelper.AddValueParameter(adapter.SelectByDeptorProcCommand, StringTable.VX(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(enforceProcedureId)));
                DbAdapterHelper.AddValueParameter(adapter.SelectByDeptorProcCommand, StringTable.vf(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(procedureId)));
                adapter.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.amV(), ex);
            }
        }

        /// <summary>
        /// Same pattern as LoadByPair, but SelectByProcedureCommand receives only the enforcement
        /// procedure id.
        /// </summary>
        public static ManagerProcedureDataSet LoadByParent(Guid enforceProcedureId)
        {
            try
            {
                RegistryAdapter adapter = new RegistryAdapter(ref DbConnectionManager.Connection);
                ManagerProcedureDataSet result = new ManagerProcedureDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectByProcedureCommand;
                DbAdapterHelper.AddValueParameter(adapter.SelectByProcedureCommand, StringTable.VX(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(enforceProcedureId)));
                adapter.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.amV(), ex);
            }
        }

        /// <summary>
        /// Uses SelectByManagerDeptorCommand. Unlike LoadByPair, procedureId is bound first and
        /// enforceProcedureId second, each under its own parameter name. Its error message differs
        /// from the other loaders.
        /// </summary>
        public static ManagerProcedureDataSet LoadByParentAndItem(Guid procedureId, Guid enforceProcedureId)
        {
            try
            {
                RegistryAdapter adapter = new RegistryAdapter(ref DbConnectionManager.Connection);
                ManagerProcedureDataSet result = new ManagerProcedureDataSet();
                adapter.DataAdapter.SelectCommand = adapter.SelectByManagerDeptorCommand;
                DbAdapterHelper.AddValueParameter(adapter.SelectByManagerDeptorCommand, StringTable.CachedString746(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(procedureId)));
                DbAdapterHelper.AddValueParameter(adapter.SelectByManagerDeptorCommand, StringTable.vf(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(enforceProcedureId)));
                adapter.DataAdapter.Fill(result);
                return result;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.agT(), ex);
            }
        }

        /// <summary>
        /// Returns the full LoadInTransaction result when allProcedures is true. Otherwise it
        /// builds a new dataset and merges into it only the rows of table A that match the same
        /// filter expression IsMissing uses.
        /// </summary>
        public static ManagerProcedureDataSet LoadMerged(Guid enforcementProcedureId, bool allProcedures)
        {
            try
            {
                ManagerProcedureDataSet full = LoadInTransaction(enforcementProcedureId, null, null);
                if (allProcedures)
                {
                    return full;
                }
                ManagerProcedureDataSet result = new ManagerProcedureDataSet();
                // Merge copies the selected rows into the empty dataset, so the caller receives a
                // set holding only the filtered rows.
                result.Merge(full.A.Select(StringTable.aIW()));
                return result;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.agT(), ex);
            }
        }

        /// <summary>
        /// True when A.au of the LoadInTransaction result is greater than zero.
        /// </summary>
        public static bool HasRows(Guid procedureId)
        {
            try
            {
                return LoadInTransaction(procedureId, null, null).A.au > 0;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.amV(), ex);
            }
        }

        /// <summary>
        /// Same test as HasRows, but on the LoadDetailed result, which also runs UpdateStatuses as
        /// a side effect.
        /// </summary>
        public static bool HasRecords(Guid procedureId)
        {
            try
            {
                return LoadDetailed(procedureId, null).A.au > 0;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.amV(), ex);
            }
        }

        /// <summary>
        /// Builds a SQL text from two fixed fragments around a middle fragment chosen by kind. It
        /// then runs the query on the shared connection and returns one label per result row. A
        /// kind not listed in the switch keeps str at its initial value.
        /// </summary>
        public static IEnumerable<string> GetStatusLabels(Guid procedureId, CounterpartyKind kind)
        {
            string str = string.Empty;
            switch (kind)
            {
                case CounterpartyKind.Value0:
                    str = StringTable.LocalText698();
                    break;
                case CounterpartyKind.Value4:
                    str = StringTable.amY();
                    break;
                case CounterpartyKind.b:
                    str = StringTable.amy();
                    break;
                case CounterpartyKind.Value1:
                    str = StringTable.amZ();
                    break;
                case CounterpartyKind.Value2:
                    str = StringTable.amz();
                    break;
            }
            // The final command text is the first fragment, then the kind-specific fragment, then
            // the closing fragment. Only procedureId is bound as a parameter.
            string str2 = StringTable.aNA() + str + StringTable.aNa();
            try
            {
                using (IDbCommand dbCommand = DbConnectionManager.Connection.CreateCommand())
                {
                    dbCommand.CommandText = str2;
                    DbAdapterHelper.AddValueParameter(dbCommand, StringTable.wK(), procedureId);
                    using (IDataReader dataReader = dbCommand.ExecuteReader())
                    {
                        List<string> list = new List<string>();
                        while (dataReader.Read())
                        {
                            // A null or DBNull asset id is turned into Guid.Empty before the asset
                            // type lookup, so such rows still produce a label.
                            object obj = dataReader[StringTable.CachedString742()];
                            string ownershipCode = RecordHelper.GetOwnershipCode(RecordHelper.FindAssetType((obj != null && obj != DBNull.Value) ? ((Guid)obj) : Guid.Empty, null));
                            object name = RuntimeHelpers.GetObjectValue(dataReader[StringTable.Ks()]);
                            // Each label is the row's name value, then a separator string, then
                            // the ownership code. Operators.AddObject joins them with late-bound
                            // VB semantics before conversion to string.
                            list.Add(Conversions.ToString(Operators.AddObject(Operators.AddObject(name, StringTable.LocalText487()), ownershipCode)));
                        }
                        // The list is fully built while the reader is still open, and returned
                        // before the using blocks dispose the reader and the command.
                        return list;
                    }
                }
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.aNB(), ex);
            }
        }

        /// <summary>
        /// Runs SelectCountByRegistryOwnerCommand as a scalar query and returns true when the count
        /// is positive. A scalar that cannot be converted to an integer yields false instead of an
        /// error.
        /// </summary>
        public static bool HasEntries(Guid procedureId)
        {
            // The adapter is built outside the try, so a failure in the constructor is not wrapped
            // in DataAccessException.
            RegistryAdapter adapter = new RegistryAdapter(ref DbConnectionManager.Connection);
            bool result;
            try
            {
                DbAdapterHelper.AddValueParameter(adapter.SelectCountByRegistryOwnerCommand, StringTable.wK(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(procedureId)));
                object count = RuntimeHelpers.GetObjectValue(adapter.SelectCountByRegistryOwnerCommand.ExecuteScalar());
                try
                {
                    // Conversions.ToInteger throws on values such as DBNull; the inner catch maps
                    // that case to false rather than rethrowing.
                    result = (Conversions.ToInteger(count) > 0);
                }
                catch (Exception)
                {
                    result = false;
                }
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.amV(), ex);
            }
            return result;
        }

        /// <summary>
        /// Closes a procedure in two phases. The close update runs and commits in its own
        /// ReadCommitted transaction. Only after that, the procedure's document folder is moved if
        /// its computed path changed. A failure in the first phase is rolled back and rethrown;
        /// folder problems mostly end as warnings shown to the user.
        /// </summary>
        public static void ArchiveProcedure(Guid procedureId, Guid enforceProcedureId, Guid oldEnforceProcedureId, bool importAllowed = true)
        {
            RegistryAdapter adapter = null;
            // The booking id and the old folder path are computed before the update, so the later
            // path computed after the commit can be compared with the earlier one.
            Guid guid = FindBookingId(procedureId, enforceProcedureId, oldEnforceProcedureId, null);
            string oldFolder = DocumentPaths.GetDocumentFolder(guid, null);
            try
            {
                adapter = new RegistryAdapter(ref DbConnectionManager.Connection);
                // The transaction is stored on UpdateCloseProcedureCommand itself, and the commit
                // and rollback below reach it through that property.
                adapter.UpdateCloseProcedureCommand.Transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                DbAdapterHelper.AddValueParameter(adapter.UpdateCloseProcedureCommand, StringTable.aib(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(importAllowed)));
                // importAllowed sets both the flag parameter and the date parameter: true binds
                // the current local time, false binds DBNull.
                if (importAllowed)
                {
                    DbAdapterHelper.AddParameter(adapter.UpdateCloseProcedureCommand, StringTable.aNb(), DateTime.Now, DbType.DateTime);
                }
                else
                {
                    DbAdapterHelper.AddParameter(adapter.UpdateCloseProcedureCommand, StringTable.aNb(), DBNull.Value, DbType.DateTime);
                }
                DbAdapterHelper.AddValueParameter(adapter.UpdateCloseProcedureCommand, StringTable.CachedString746(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(procedureId)));
                DbAdapterHelper.AddValueParameter(adapter.UpdateCloseProcedureCommand, StringTable.VX(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(enforceProcedureId)));
                // Three ids are bound in order: procedureId, enforceProcedureId, then
                // oldEnforceProcedureId.
                DbAdapterHelper.AddValueParameter(adapter.UpdateCloseProcedureCommand, StringTable.vf(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(oldEnforceProcedureId)));
                adapter.UpdateCloseProcedureCommand.ExecuteNonQuery();
                adapter.UpdateCloseProcedureCommand.Transaction.Commit();
            }
            catch (Exception ex)
            {
                adapter.UpdateCloseProcedureCommand.Transaction.Rollback();
                throw new DataAccessException(StringTable.aNC(), ex);
            }
            try
            {
                // With an empty booking id no folder work is done.
                if (!(guid == Guid.Empty))
                {
                    string newFolder = DocumentPaths.GetDocumentFolder(guid, null);
                    try
                    {
                        // CompareString with textCompare false compares the two paths by ordinal
                        // value, so a change only in letter case counts as a difference. A move is
                        // attempted only when the paths differ and the old folder exists.
                        if (Operators.CompareString(oldFolder, newFolder, false) != 0 && Directory.Exists(oldFolder))
                        {
                            if (Directory.Exists(newFolder))
                            {
                                // An existing target folder is deleted recursively first, because
                                // Directory.Move fails when the destination already exists.
                                Directory.Delete(newFolder, true);
                            }
                            Directory.Move(oldFolder, newFolder);
                        }
                    }
                    catch (IOException ex2)
                    {
                        Log.Error(ex2.Message, ex2);
                        MessageDisplay.ShowWarning(null, StringTable.aNc());
                    }
                    catch (SecurityException ex3)
                    {
                        Log.Error(ex3.Message, ex3);
                        MessageDisplay.ShowWarning(null, StringTable.aND() + newFolder + StringTable.aNd());
                    }
                    catch (DataAccessException ex4)
                    {
                        Log.Error(ex4.Message, ex4);
                        MessageDisplay.ShowWarning(null, ex4.Message);
                    }
                    catch (Exception ex5)
                    {
                        Log.Error(ex5.Message, ex5);
                        throw new DataAccessException(StringTable.aNE(), ex5);
                    }
                }
            }
            catch (DataAccessException ex6)
            {
                MessageDisplay.ShowWarning(null, ex6.Message);
            }
        }

        /// <summary>
        /// Copies a procedure's data to targetProcedureId inside one ReadCommitted transaction.
        /// Either every step commits together or the transaction is rolled back and a
        /// DataAccessException is thrown. The order matters: debtAccount is filled during branch
        /// copying and used again by the mortgagee copy and LinkClaims; idMap collects id pairs
        /// from the mapped copies for CopyDemands; registry is shared by several copy steps. When
        /// enforceData is given, an enforcement record and demands are also written and a family
        /// move may follow.
        /// </summary>
        public static void CopyProcedure(Guid procedureId, Guid targetProcedureId, ManagerProcedureDataSet.ManagerProcedureRow enforceData = null)
        {
            IDbTransaction transaction = null;
            try
            {
                RegistryAdapter adapter = new RegistryAdapter(ref DbConnectionManager.Connection);
                transaction = adapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                // The claim-link check runs before any copying, so it sees the target as it was
                // before this copy began.
                bool linkedToActiveClaim = ClaimLinkService.IsLinkedToActiveClaim(targetProcedureId, transaction);
                CopyAttachments(procedureId, targetProcedureId, adapter, transaction);
                DebtAccount debtAccount = new DebtAccount();
                CopyBranchesAndUnits(procedureId, targetProcedureId, adapter, transaction, debtAccount);
                ManagerProcedureDataSet procedures = LoadByIdentifierInTransaction(procedureId, transaction);
                Dictionary<Guid, Guid> idMap = new Dictionary<Guid, Guid>();
                CreditorRegistryDataSet registry = new CreditorRegistryDataSet();
                // Each inner array holds two values that are passed to CopyMappedRecords as its
                // third and fourth arguments, in array order.
                byte[][] mappedKinds =
                {
                    new byte[] { 1, 1 }, new byte[] { 2, 1 },
                    new byte[] { 10, 1 }, new byte[] { 10, 2 }, new byte[] { 10, 4 },
                    new byte[] { 3, 1 }, new byte[] { 3, 2 }, new byte[] { 3, 4 },
                    new byte[] { 41, 1 }, new byte[] { 42, 1 },
                    new byte[] { 43, 1 }, new byte[] { 43, 2 }, new byte[] { 43, 3 }, new byte[] { 43, 4 },
                    new byte[] { 44, 1 }, new byte[] { 44, 2 }, new byte[] { 44, 3 }, new byte[] { 44, 4 },
                    new byte[] { 50, 1 }, new byte[] { 50, 2 }, new byte[] { 50, 3 }, new byte[] { 50, 4 }
                };
                foreach (byte[] kinds in mappedKinds)
                {
                    // The id pairs returned by each mapped copy are merged into idMap, which
                    // CopyDemands later uses to remap item ids.
                    DictionaryExtensions.CopyMissingEntries(idMap, CopyMappedRecords(procedureId, targetProcedureId, kinds[0], kinds[1], transaction, registry, false));
                }
                if (procedures.A.au > 0)
                {
                    ManagerProcedureDataSet.ManagerProcedureRow firstRow = procedures.A[0];
                    // Mortgagees are copied only when the first loaded row's a value, or its
                    // IdentifierValue5 when column 18 is not null, equals the Guid of
                    // OwnershipType2.E. IsColumn18Null is checked before IdentifierValue5 is read,
                    // which keeps a null column from being read.
                    if (firstRow.a == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.E) || !firstRow.IsColumn18Null() && firstRow.IdentifierValue5 == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.E))
                    {
                        CopyMortgageesWithClaims(procedureId, targetProcedureId, adapter, transaction, registry, debtAccount);
                    }
                }
                // Claims go into their own CreditorRegistryDataSet, separate from registry, and
                // that set is what LinkClaims receives.
                CreditorRegistryDataSet claims = new CreditorRegistryDataSet();
                CopyMappedRecords(procedureId, targetProcedureId, 11, 0, transaction, claims, linkedToActiveClaim);
                // Kind 12 always passes false, while kinds 11, 13, 14 and 15 pass the
                // linkedToActiveClaim result found at the start.
                CopyMappedRecords(procedureId, targetProcedureId, 12, 0, transaction, claims, false);
                CopyMappedRecords(procedureId, targetProcedureId, 13, 0, transaction, claims, linkedToActiveClaim);
                CopyMappedRecords(procedureId, targetProcedureId, 14, 0, transaction, claims, linkedToActiveClaim);
                CopyMappedRecords(procedureId, targetProcedureId, 15, 0, transaction, claims, linkedToActiveClaim);
                CopyRootAndChains(procedureId, targetProcedureId, adapter, transaction, registry);
                CopyItems(procedureId, targetProcedureId, adapter, transaction);
                CopyNotes(procedureId, targetProcedureId, adapter, transaction);
                CopyRecordTree(procedureId, targetProcedureId, adapter, transaction, registry);
                CloneMatchingRows(procedureId, targetProcedureId, adapter, transaction);
                ClaimLinkService.LinkClaims(procedureId, targetProcedureId, adapter, transaction, debtAccount, claims);
                if (enforceData != null)
                {
                    InsertRecord(enforceData, transaction);
                    // CopyDemands runs after all mapped copies, so idMap is complete by the time
                    // demand item ids are remapped.
                    CopyDemands(procedureId, targetProcedureId, idMap, transaction);
                }
                AuditRunner.ProcessRecords(procedureId, targetProcedureId, transaction.Connection, transaction);
                if (enforceData != null)
                {
                    RecordHelper.OwnershipType2 ownershipType = RecordHelper.FindAssetType(procedures.A[0].a, null);
                    int ownershipCode = (int)ownershipType;
                    // Checks the numeric value of the ownership type from the first loaded row; a
                    // family move is made only for values 5 through 8 inclusive, and only when
                    // enforceData was given.
                    if (ownershipCode >= 5 && ownershipCode <= 8)
                    {
                        new FamilyRepository(DbConnectionManager.Connection, procedureId).MoveToFamily(targetProcedureId, transaction);
                    }
                }
                // Commit is the last step, so a failure in any earlier helper reaches the catch
                // and rolls back every change made so far.
                transaction.Commit();
            }
            catch (Exception ex)
            {
                transaction.Rollback();
                throw new DataAccessException(StringTable.aNe(), ex);
            }
        }

        /// <summary>
        /// Inserts one row with procedureId and the Int16 constants 1 and -1, enlisted in the given
        /// transaction.
        /// </summary>
        private static void InsertDefaultSettings(Guid procedureId, IDbTransaction transaction)
        {
            using (IDbCommand dbCommand = DbConnectionManager.Connection.CreateCommand())
            {
                dbCommand.CommandText = StringTable.aNF();
                dbCommand.Transaction = transaction;
                DbAdapterHelper.AddParameter(dbCommand, StringTable.aNf(), procedureId, DbType.Guid);
                DbAdapterHelper.AddParameter(dbCommand, StringTable.aNG(), (short)1, DbType.Int16);
                DbAdapterHelper.AddParameter(dbCommand, StringTable.aNg(), (short)(-1), DbType.Int16);
                dbCommand.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Resolves the ownership type from row.a inside the same transaction, so the lookup can
        /// see rows written earlier in it. It then wraps the row and that type in a ProcedureRecord
        /// and writes it with InsertDetail.
        /// </summary>
        private static void InsertRecord(ManagerProcedureDataSet.ManagerProcedureRow row, IDbTransaction transaction)
        {
            RecordHelper.OwnershipType2 ownershipType = RecordHelper.FindAssetType(row.a, transaction);
            InsertDetail(new ProcedureRecord(row, ownershipType), transaction);
        }

        /// <summary>
        /// Clones every demand of procedureId onto targetProcedureId, giving each clone a new id. A
        /// demand with no item id is copied as is. A demand whose item id is not a key in
        /// lotIdsRenewals is skipped. Other demands get the mapped item id. Nothing is inserted
        /// when the source has no demands or every row was skipped.
        /// </summary>
        private static void CopyDemands(Guid procedureId, Guid targetProcedureId, Dictionary<Guid, Guid> lotIdsRenewals, IDbTransaction transaction)
        {
            EfrsbDemandDAO efrsbDemandDAO = new EfrsbDemandDAO(DbConnectionManager.Connection);
            EfrsbDemandDS efrsbDemandDS = efrsbDemandDAO.DoSelectByManProcId(procedureId, null, transaction);
            if (!efrsbDemandDS.EfrsbDemand.Any<EfrsbDemandDS.EfrsbDemandRow>())
            {
                return;
            }
            EfrsbDemandDS efrsbDemandDS2 = new EfrsbDemandDS();
            foreach (EfrsbDemandDS.EfrsbDemandRow efrsbDemandRow in efrsbDemandDS.EfrsbDemand)
            {
                EfrsbDemandDS.EfrsbDemandRow efrsbDemandRow2 = efrsbDemandDS2.EfrsbDemand.NewEfrsbDemandRow();
                // ItemArray copies all column values first; the id, owner procedure and item id
                // are then overwritten on the clone only, leaving the source row unchanged.
                efrsbDemandRow2.ItemArray = efrsbDemandRow.ItemArray;
                efrsbDemandRow2.id = Guid.NewGuid();
                efrsbDemandRow2.manager_procedure_id = targetProcedureId;
                if (!efrsbDemandRow2.Isitem_idNull())
                {
                    if (!lotIdsRenewals.ContainsKey(efrsbDemandRow2.item_id))
                    {
                        // continue skips AddEfrsbDemandRow, so a demand pointing to an item
                        // without a mapping is left out of the copy.
                        continue;
                    }
                    efrsbDemandRow2.item_id = lotIdsRenewals[efrsbDemandRow2.item_id];
                }
                efrsbDemandDS2.EfrsbDemand.AddEfrsbDemandRow(efrsbDemandRow2);
            }
            if (efrsbDemandDS2.EfrsbDemand.Any<EfrsbDemandDS.EfrsbDemandRow>())
            {
                efrsbDemandDAO.DoInsertCommand(efrsbDemandDS2, transaction);
            }
        }

        /// <summary>
        /// Inserts one row built from the eight ProcedureRecord values, each with an explicit
        /// DbType; the two timestamps are bound as Date and three small codes as Int16.
        /// </summary>
        private static void InsertDetail(ProcedureRecord enforceWinnerData, IDbTransaction transaction)
        {
            using (IDbCommand dbCommand = DbConnectionManager.Connection.CreateCommand())
            {
                dbCommand.CommandText = StringTable.aNH();
                dbCommand.Transaction = transaction;
                DbAdapterHelper.AddParameter(dbCommand, StringTable.LocalText644(), enforceWinnerData.Identifier, DbType.Guid);
                DbAdapterHelper.AddParameter(dbCommand, StringTable.aNf(), enforceWinnerData.DocumentId, DbType.Guid);
                DbAdapterHelper.AddParameter(dbCommand, StringTable.LocalText680(), enforceWinnerData.OwnerId, DbType.Guid);
                DbAdapterHelper.AddParameter(dbCommand, StringTable.aNG(), enforceWinnerData.Category, DbType.Int16);
                DbAdapterHelper.AddParameter(dbCommand, StringTable.aNg(), enforceWinnerData.TypeCode, DbType.Int16);
                DbAdapterHelper.AddParameter(dbCommand, StringTable.aNh(), enforceWinnerData.CreatedAt, DbType.Date);
                DbAdapterHelper.AddParameter(dbCommand, StringTable.aNI(), enforceWinnerData.ExpiresAt, DbType.Date);
                DbAdapterHelper.AddParameter(dbCommand, StringTable.aNi(), enforceWinnerData.Stage, DbType.Int16);
                dbCommand.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// For each team row of the source procedure, MoveTeamCommand writes a copy under a new id
        /// for the target. The registry records that the target holds for that team row are then
        /// loaded, pointed at the new id through ReferenceId2, and saved, all inside the caller's
        /// transaction.
        /// </summary>
        private static void CopyItems(Guid procedureId, Guid targetProcedureId, RegistryAdapter adapter, IDbTransaction transaction)
        {
            ItemTableAdapter itemAdapter = new ItemTableAdapter(ref DbConnectionManager.Connection);
            ManagerProcedureTeamDataSet teams = new ManagerProcedureTeamDataSet();
            itemAdapter.DataAdapter.SelectCommand = itemAdapter.SelectCommand;
            itemAdapter.DataAdapter.SelectCommand.Transaction = transaction;
            DbAdapterHelper.AddValueParameter(itemAdapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(procedureId)));
            itemAdapter.DataAdapter.Fill(teams);
            foreach (ManagerProcedureTeamDataSet.TeamRow curRow in teams.TeamTable)
            {
                Guid guid = Guid.NewGuid();
                // MoveTeamCommand is reused across iterations, so its parameters are cleared
                // before each bind; otherwise the parameters would pile up from one row to the
                // next.
                adapter.MoveTeamCommand.Transaction = transaction;
                adapter.MoveTeamCommand.Parameters.Clear();
                DbAdapterHelper.AddValueParameter(adapter.MoveTeamCommand, StringTable.aNJ(), guid);
                DbAdapterHelper.AddValueParameter(adapter.MoveTeamCommand, StringTable.aNj(), targetProcedureId);
                DbAdapterHelper.AddValueParameter(adapter.MoveTeamCommand, StringTable.aNK(), curRow.Id);
                adapter.MoveTeamCommand.ExecuteNonQuery();
                // This runs after ExecuteNonQuery, so the registry lookup by target id and source
                // row id happens once the move for this row has run.
                CreditorRegistryDataSet registry = AmountQueries.LoadRecordByKeys(targetProcedureId, curRow.Id, transaction);
                foreach (CreditorRegistryDataSet.CreditorRegistryRow curAcc in registry.a)
                {
                    curAcc.ReferenceId2 = guid;
                    AmountQueries.SaveDemandChanges(curAcc, curAcc, false, registry, transaction, false);
                }
            }
        }

        /// <summary>
        /// Reads rows for the procedure with the ReportCommands' SecondaryCommand, then runs the
        /// registry adapter's MoveTeamCommand once per row with a new id, the target procedure id
        /// and the row's A value.
        /// </summary>
        private static void CopyAttachments(Guid procedureId, Guid targetProcedureId, RegistryAdapter adapter, IDbTransaction transaction)
        {
            ReportCommands reportCommands = new ReportCommands(ref DbConnectionManager.Connection);
            CreditorRegistry.o dSAttachReplication = new CreditorRegistry.o();
            reportCommands.DataAdapter.SelectCommand = reportCommands.SecondaryCommand;
            reportCommands.DataAdapter.SelectCommand.Transaction = transaction;
            DbAdapterHelper.AddValueParameter(reportCommands.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(procedureId)));
            reportCommands.DataAdapter.Fill(dSAttachReplication);
            foreach (CreditorRegistry.o.DebtorPropertyRow rowAttachReplication in dSAttachReplication.A)
            {
                adapter.MoveTeamCommand.Transaction = transaction;
                // Cleared each time because the command object is shared across loop iterations
                // and with CopyItems.
                adapter.MoveTeamCommand.Parameters.Clear();
                DbAdapterHelper.AddValueParameter(adapter.MoveTeamCommand, StringTable.aNJ(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(Guid.NewGuid())));
                DbAdapterHelper.AddValueParameter(adapter.MoveTeamCommand, StringTable.aNj(), targetProcedureId);
                DbAdapterHelper.AddValueParameter(adapter.MoveTeamCommand, StringTable.aNK(), rowAttachReplication.A);
                adapter.MoveTeamCommand.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Reads rows with ProcedureAdapter2's select command and runs MoveRepresentativeCommand
        /// once per row with a new id, the target procedure id and the row's A value, all in the
        /// caller's transaction.
        /// </summary>
        private static void CopyNotes(Guid procedureId, Guid targetProcedureId, RegistryAdapter adapter, IDbTransaction transaction)
        {
            ProcedureAdapter2 textAdapter = new ProcedureAdapter2(ref DbConnectionManager.Connection);
            CreditorRegistry.F dSTextReplication = new CreditorRegistry.F();
            textAdapter.DataAdapter.SelectCommand = textAdapter.SelectCommand;
            textAdapter.DataAdapter.SelectCommand.Transaction = transaction;
            DbAdapterHelper.AddValueParameter(textAdapter.DataAdapter.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(procedureId)));
            textAdapter.DataAdapter.Fill(dSTextReplication);
            foreach (CreditorRegistry.F.erd rowTextReplication in dSTextReplication.A)
            {
                adapter.MoveRepresentativeCommand.Transaction = transaction;
                // Parameters are cleared before each row because the same command object is bound
                // again on every pass.
                adapter.MoveRepresentativeCommand.Parameters.Clear();
                DbAdapterHelper.AddValueParameter(adapter.MoveRepresentativeCommand, StringTable.abp(), RuntimeHelpers.GetObjectValue(RecordHelper.ToDbValue(Guid.NewGuid())));
                DbAdapterHelper.AddValueParameter(adapter.MoveRepresentativeCommand, StringTable.aNj(), targetProcedureId);
                DbAdapterHelper.AddValueParameter(adapter.MoveRepresentativeCommand, StringTable.aNk(), rowTextReplication.A);
                adapter.MoveRepresentativeCommand.ExecuteNonQuery();
            }
        }
    }
}
