/*
 * Loads creditor-registry rows into a caller's typed data set through a new adapter on the shared
 * DbConnectionManager connection. Each method picks a prepared select command, sometimes extends
 * its text with StringTable fragments, adds parameters through DbAdapterHelper and fills the data
 * set. The methods with try blocks record failures with ProjectData and rethrow them wrapped in a
 * DataAccessException; those that begin a transaction or are handed one roll it back first.
 * Several loaders then post-process the filled rows with SetClaimEndDates, UpdateClaimFlags,
 * ResolveClaimReferences, ApplyBankDetails or RefreshClaims. Two sequence methods return a scalar
 * query result plus one, or 1 when the value is DBNull or cannot be used.
 */
using App.Resources;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.Data;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace DataAccess
{
    public partial class AmountQueries
    {
        /// <summary>
        /// Fills data with the rows matched by recordId and date, then runs UpdateClaimFlags for
        /// the same date inside the same transaction. When transaction is null, the method begins
        /// its own ReadCommitted transaction and commits it. A transaction from the caller is left
        /// uncommitted for the caller to finish. On any failure the active transaction is rolled
        /// back, whether the method owns it or not, and the error is rethrown wrapped.
        /// </summary>
        public static void LoadClaimsAtDate(Guid recordId, DateTime date, global::CreditorRegistry.CreditorRegistryDataSet data, IDbTransaction transaction = null)
        {
            // The adapter and the transaction started below use the same
            // DbConnectionManager.Connection, so the select command can be enlisted in that
            // transaction.
            global::App.Data2.ChildAdapter adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
            IDbTransaction activeTransaction = null;
            try
            {
                if (transaction == null)
                {
                    activeTransaction = global::App.Data4.DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    activeTransaction = transaction;
                }
                // The select command is assigned first because the transaction and both parameters
                // below are attached to this command object.
                adapter.lhn.SelectCommand = adapter.h();
                adapter.lhn.SelectCommand.Transaction = activeTransaction;
                // Each value goes through RecordHelper.ToDbValue before it is bound. The parameter
                // names come from StringTable entries.
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.acb(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(recordId)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.aFv(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(date)));
                // Fill adds to data and does not clear it, so rows the caller already loaded stay
                // in place.
                adapter.lhn.Fill(data);
                // UpdateClaimFlags gets the active transaction, so its work is committed or rolled
                // back together with this read.
                UpdateClaimFlags(data, date, false, activeTransaction);
                // The method commits only a transaction it began itself. A caller's transaction
                // stays open here.
                if (transaction == null)
                {
                    activeTransaction.Commit();
                }
            }
            catch (Exception exception1)
            {
                // SetProjectError records the exception for Visual Basic's Err object. The
                // original exception travels on as the inner exception of the DataAccessException.
                ProjectData.SetProjectError(exception1);
                Exception exception = exception1;
                // This rollback also runs on a transaction the caller supplied, so on failure that
                // transaction is ended here.
                activeTransaction.Rollback();
                throw new global::DataSync.DataAccessException(StringTable.aFV(), exception);
            }
        }

        /// <summary>
        /// Uses the filtered FillFiltered load only when kind and subKind are both nonzero.
        /// Otherwise it uses LoadItems, which ignores filterFlag. For example, kind 3 with subKind
        /// 0 goes to LoadItems. After loading, SetClaimEndDates is always called with setEndDates
        /// passed through, so that method decides what the flag does. References are resolved on
        /// request, bank details are applied, and every row's StatusText is rebuilt.
        /// </summary>
        public static void LoadWithDeclension(Guid projectId, global::CreditorRegistry.CreditorRegistryDataSet data, byte kind, byte subKind, bool setEndDates = false, bool resolveReferences = false, bool filterFlag = false, global::App.Data4.QueryBuilder query = null)
        {
            // Logs projectId and kind at warning level before any database work, using a
            // StringTable format string.
            log2.WarnFormat(StringTable.aFW(), projectId, kind);
            if (kind != 0 && subKind != 0)
            {
                FillFiltered(projectId, kind, subKind, data, filterFlag, query);
            }
            else
            {
                LoadItems(projectId, data, query);
            }
            // SetClaimEndDates receives DateTime.MinValue as its date here, with the alternate
            // flag false.
            SetClaimEndDates(setEndDates, data, DateTime.MinValue, false);
            if (resolveReferences)
            {
                ResolveClaimReferences(data);
            }
            ApplyBankDetails(data);
            // The procedure lookup and the default-debtor check run once, and only when rows were
            // loaded. The single flag is then reused for every row.
            if (data.a.RowCount > 0)
            {
                bool isDefaultDebtor = DebtorRepository.HasDefaultDebtor(global::DataSync.ProcedureService.LoadByIdentifier(projectId).A[0].B, null);
                foreach (global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow row in data.a)
                {
                    // Overwrites each row's StatusText with a nominative-case text built from
                    // StatusCode, Priority and the shared default-debtor flag.
                    row.StatusText = global::AmaCore.TextUtils.DeclineCompoundNumber(row.StatusCode, row.Priority, isDefaultDebtor, OBVEVO.Domain.Declension.Padezh.Nominative);
                }
            }
        }

        /// <summary>
        /// Loads into a private data set, adjusts the rows there, and imports them into data in a
        /// fixed sort order after the transaction commits. The method always begins and owns its
        /// own ReadCommitted transaction. It accepts none from the caller. When query is given, its
        /// where clause can be appended to the select text and its parameters are copied over. With
        /// a null query, only projectId filters the select.
        /// </summary>
        public static void LoadItems(Guid projectId, global::CreditorRegistry.CreditorRegistryDataSet data, global::App.Data4.QueryBuilder query = null)
        {
            global::App.Data2.ChildAdapter adapter = null;
            IDbTransaction transaction = null;
            // Working in a separate data set means rows reach data only in the sorted order
            // imposed at the end, and only after a successful commit.
            global::CreditorRegistry.CreditorRegistryDataSet loaded = new global::CreditorRegistry.CreditorRegistryDataSet();
            try
            {
                adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
                transaction = adapter.lhl.BeginTransaction(IsolationLevel.ReadCommitted);
                adapter.lhn.SelectCommand = adapter.ai();
                // The projectId parameter is bound before any query text is appended. Later
                // parameters are added after it.
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(projectId)));
                adapter.lhn.SelectCommand.Transaction = transaction;
                if (query != null)
                {
                    // The query's where clause is rewritten by three chained replacements, each
                    // pair taken from StringTable, before it is checked or used.
                    string whereClause = query.WhereClause.Replace(StringTable.tL(), StringTable.aFQ()).Replace(StringTable.aFB(), StringTable.aFq()).Replace(StringTable.uN(), StringTable.ao());
                    // The clause is appended only if it is still non-blank after one more fragment
                    // is removed and whitespace is trimmed. A clause made of just that fragment
                    // therefore adds nothing to the command.
                    if (whereClause.Replace(StringTable.aFR(), StringTable.ao()).Trim().Length > 0)
                    {
                        IDbCommand command = adapter.lhn.SelectCommand;
                        // A StringTable separator goes between the existing command text and the
                        // rewritten clause.
                        command.CommandText = command.CommandText + StringTable.CachedString772() + whereClause;
                    }
                }
                if (query != null)
                {
                    // Parameters are copied whenever query is given, even when its clause was not
                    // appended. Each value goes through RecordHelper.ToDbValue.
                    foreach (IDbDataParameter parameter in query.Parameters)
                    {
                        global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, parameter.ParameterName, RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(RuntimeHelpers.GetObjectValue(parameter.Value))));
                    }
                }
                adapter.lhn.Fill(loaded);
                foreach (global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow row in loaded.a)
                {
                    // IsDeleted is derived from Column45 alone: a non-null Column45 marks the row
                    // deleted, and a null one clears the flag.
                    row.IsDeleted = !row.IsColumn45Null();
                    // Any row with a non-null Group gets Priority 3, replacing the loaded value
                    // before the rows are ordered.
                    if (!row.IsGroupNull())
                    {
                        row.Priority = 3;
                    }
                }
                // Only rows that pass IsStatusThree are revisited. A row also needs both Column45
                // and Group non-null before its linked records for SupplierId are loaded in the
                // same transaction.
                foreach (global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow row in System.Data.TypedTableBaseExtensions.Where(loaded.a, PredicateCache.Instance.IsStatusThree))
                {
                    if (!row.IsColumn45Null() && !row.IsGroupNull())
                    {
                        global::CreditorRegistry.CreditorRegistryDataSet linked = LoadRecord(row.SupplierId, transaction);
                        // With no linked rows, the row keeps the CreditorCode it was loaded with.
                        if (linked.a.RowCount > 0)
                        {
                            // strLink starts empty so the separator goes only between codes. For
                            // example, linked codes X, Y and Z give X, separator, Y, separator, Z,
                            // with no leading or trailing separator.
                            string strLink = string.Empty;
                            foreach (global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow linkedRow in linked.a)
                            {
                                if (!string.IsNullOrEmpty(strLink))
                                {
                                    strLink += StringTable.aaT();
                                }
                                strLink += linkedRow.CreditorCode;
                            }
                            // The joined string replaces the row's own CreditorCode.
                            row.CreditorCode = strLink;
                        }
                    }
                }
                ApplyBankDetails(data);
                // Commit comes before the sort and import. Those later steps run outside the try
                // block, so their failures are not wrapped in DataAccessException.
                transaction.Commit();
            }
            catch (Exception exception1)
            {
                ProjectData.SetProjectError(exception1);
                Exception exception = exception1;
                if (transaction != null)
                {
                    // The null check covers failures in creating the adapter or beginning the
                    // transaction, before any transaction exists.
                    transaction.Rollback();
                }
                throw new global::DataSync.DataAccessException(StringTable.aFw(), exception);
            }
            // With no loaded rows, the procedure lookup is skipped and nothing is imported into
            // data.
            if (loaded.a.RowCount > 0)
            {
                // ModeConverter carries the default-debtor flag for the first sort key. Rows are
                // then ordered by GetModeValue, then GetStatus, then GetDateOrMin, then GetCode.
                ModeConverter modeConverter = new ModeConverter();
                modeConverter.Mode = DebtorRepository.HasDefaultDebtor(global::DataSync.ProcedureService.LoadByIdentifier(projectId).A[0].B, null);
                OrderedEnumerableRowCollection<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow> orderedByMode = System.Data.TypedTableBaseExtensions.OrderBy<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow, int>(loaded.a, modeConverter.GetModeValue);
                OrderedEnumerableRowCollection<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow> orderedByStatus = System.Data.EnumerableRowCollectionExtensions.ThenBy<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow, byte>(orderedByMode, PredicateCache.Instance.GetStatus);
                OrderedEnumerableRowCollection<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow> orderedByDate = System.Data.EnumerableRowCollectionExtensions.ThenBy<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow, DateTime>(orderedByStatus, PredicateCache.Instance.GetDateOrMin);
                IEnumerable<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow> result = System.Data.EnumerableRowCollectionExtensions.ThenBy<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow, string>(orderedByDate, PredicateCache.Instance.GetCode);
                foreach (global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow row in result)
                {
                    // ImportRow copies each row, with its values and row state, into data's table
                    // in the sorted order. The copies go after any rows data already held.
                    data.a.ImportRow(row);
                }
            }
        }

        /// <summary>
        /// Maps a status number to a code. Statuses 1, 2, 41, 42, 43, 44 and 50 map to themselves,
        /// and 10 maps to 3. Status 3 maps to 4 when alternate is true and to 3 otherwise. For
        /// example, (3, true) gives 4 and (10, false) gives 3. Any other status, such as 0 or 4,
        /// throws ArgumentException.
        /// </summary>
        private static int MapStatusCode(int status, bool alternate)
        {
            int code;
            switch (status)
            {
                case 1:
                    code = 1;
                    break;
                case 2:
                    code = 2;
                    break;
                case 3:
                    code = alternate ? 4 : 3;
                    break;
                case 10:
                    code = 3;
                    break;
                case 41:
                    code = 41;
                    break;
                case 42:
                    code = 42;
                    break;
                case 43:
                    code = 43;
                    break;
                case 44:
                    code = 44;
                    break;
                case 50:
                    code = 50;
                    break;
                default:
                    throw new ArgumentException(StringTable.aFX());
            }
            return code;
        }

        /// <summary>
        /// Returns false when claimId finds no row or the first row is not active. In those cases
        /// recordId is Guid.Empty and number and version are -1, while isGrouped and linkedId keep
        /// the caller's values. On success it loads the creditor data for the first row's
        /// CreditorId into the same data set. It then copies recordId, number and version from the
        /// first creditor row and sets isGrouped from the first event row.
        /// </summary>
        public static bool TryGetLatest(Guid claimId, ref Guid recordId, ref long number, ref long version, ref bool isGrouped, IDbTransaction transaction, [Optional] ref Guid linkedId)
        {
            global::CreditorRegistry.CreditorRegistryDataSet dsEventResult = new global::CreditorRegistry.CreditorRegistryDataSet();
            // These three outputs are reset before the lookup, so every false result leaves them
            // at these values.
            recordId = Guid.Empty;
            number = -1L;
            version = -1L;
            // FillLogged fills the event rows for claimId on the caller's transaction.
            FillLogged(claimId, dsEventResult, transaction, null);
            bool result;
            if (dsEventResult.a.RowCount > 0)
            {
                if (!dsEventResult.a[0].IsActive)
                {
                    result = false;
                }
                else
                {
                    // The creditor data is loaded into the same data set and transaction, so the
                    // creditor table's first row can be read right after.
                    DataSetLoader2.LoadDataSetInTransaction(dsEventResult.a[0].CreditorId, dsEventResult, transaction);
                    global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow currentEvent = dsEventResult.A[0];
                    recordId = currentEvent.RecordId;
                    number = currentEvent.D;
                    version = currentEvent.d;
                    // isGrouped is taken from the event row's Group column, not from the creditor
                    // row.
                    isGrouped = !dsEventResult.a[0].IsGroupNull();
                    if (!currentEvent.IsValue2Null())
                    {
                        // linkedId is set only when Value2 is non-null. A caller must preset it to
                        // tell a missing link apart from a found one.
                        linkedId = currentEvent.B;
                    }
                    result = true;
                }
            }
            else
            {
                result = false;
            }
            return result;
        }

        /// <summary>
        /// Picks a prepared select command by rights: values 0 to 3 and 7 each have their own
        /// command, and 4, 5 and 6 share one. The shared command differs only by an extra parameter
        /// bound to 1, 2 or 4 respectively. For example, rights 5 uses the shared command with 2. A
        /// rights value outside 0 to 7 assigns no command in the switch. projectId, kind and the
        /// date without its time of day are then bound, and data is filled.
        /// </summary>
        public static void LoadByKind(Guid projectId, byte kind, int rights, DateTime date, global::CreditorRegistry.CreditorRegistryDataSet data, bool removeFilter = false, bool setEndDates = false, IDbTransaction transaction = null)
        {
            global::App.Data2.ChildAdapter adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
            IDbTransaction activeTransaction;
            // The transaction is chosen before the try block, so a failure in BeginTransaction
            // propagates unwrapped and without rollback.
            if (transaction == null)
            {
                activeTransaction = global::App.Data4.DbConnectionManager.Connection.BeginTransaction(IsolationLevel.ReadCommitted);
            }
            else
            {
                activeTransaction = transaction;
            }

            try
            {
                // The adapter's lhm member and the command's Transaction both get the active
                // transaction.
                adapter.lhm = activeTransaction;
                switch (rights)
                {
                    case 0:
                        adapter.lhn.SelectCommand = adapter.C();
                        break;
                    case 1:
                        adapter.lhn.SelectCommand = adapter.D();
                        break;
                    case 2:
                        adapter.lhn.SelectCommand = adapter.e();
                        break;
                    case 3:
                        adapter.lhn.SelectCommand = adapter.F();
                        break;
                    case 4:
                    case 5:
                    case 6:
                        adapter.lhn.SelectCommand = adapter.E();
                        break;
                    case 7:
                        adapter.lhn.SelectCommand = adapter.d();
                        break;
                }
                adapter.lhn.SelectCommand.Transaction = activeTransaction;
                // removeFilter replaces every occurrence of one StringTable fragment in the
                // command text with another. Text that lacks the fragment is unchanged.
                if (removeFilter)
                {
                    adapter.lhn.SelectCommand.CommandText = adapter.lhn.SelectCommand.CommandText.Replace(StringTable.aFx(), StringTable.ao());
                }
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(projectId)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.yQ(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(kind)));
                // Only rights 4, 5 and 6 add this extra parameter, since only their shared command
                // gets it.
                if (rights == 4)
                {
                    global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.yq(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(1)));
                }
                if (rights == 5)
                {
                    global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.yq(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(2)));
                }
                if (rights == 6)
                {
                    global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.yq(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(4)));
                }
                // date.Date drops the time of day, so any time on the same day binds the same
                // value. For example, 14:30 becomes 00:00.
                global::App.Data4.DbAdapterHelper.AddParameter(adapter.lhn.SelectCommand, StringTable.aFC(), date.Date, DbType.DateTime);
                adapter.lhn.Fill(data);
                if (transaction == null)
                {
                    // The method commits only a transaction it began. SetClaimEndDates runs after
                    // that commit, with the same date.
                    activeTransaction.Commit();
                }
                if (setEndDates)
                {
                    SetClaimEndDates(setEndDates, data, date, false);
                }
            }
            catch (Exception exc)
            {
                ProjectData.SetProjectError(exc);
                Exception e = exc;
                // This rollback also runs on a caller-supplied transaction.
                activeTransaction.Rollback();
                throw new global::DataSync.DataAccessException(StringTable.aFc(), e);
            }
        }

        /// <summary>
        /// Loads rows for projectId, kind and the date's calendar day using whatever transaction
        /// the caller passes, including none. This method commits that transaction on success and
        /// rolls it back on failure. A caller's transaction is therefore finished by this call
        /// either way.
        /// </summary>
        public static void LoadByCodeAndDate(Guid projectId, byte kind, DateTime date, global::CreditorRegistry.CreditorRegistryDataSet data, bool removeFilter = false, IDbTransaction transaction = null)
        {
            var dal = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
            try
            {
                dal.lhm = transaction;
                dal.lhn.SelectCommand = dal.c();
                dal.lhn.SelectCommand.Transaction = transaction;
                if (removeFilter)
                    dal.lhn.SelectCommand.CommandText = dal.lhn.SelectCommand.CommandText.Replace(StringTable.aFx(), StringTable.ao());
                global::App.Data4.DbAdapterHelper.AddValueParameter(dal.lhn.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(projectId)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(dal.lhn.SelectCommand, StringTable.yQ(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(kind)));
                // The date parameter is created as DbType.DateTime with size 0 and a StringTable
                // argument. Its value is then set by late binding on a property named by a
                // StringTable entry, using date.Date.
                global::App.Data4.DbAdapterHelper.AddSizedParameter(dal.lhn.SelectCommand, StringTable.aFC(), DbType.DateTime, 0, StringTable.aFY());
                NewLateBinding.LateSetComplex(dal.lhn.SelectCommand.Parameters[StringTable.aFC()], null, StringTable.ua(), new object[] { date.Date }, null, null, false, true);
                dal.lhn.Fill(data);
                if (transaction != null)
                    transaction.Commit();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                if (transaction != null)
                    transaction.Rollback();
                throw new global::DataSync.DataAccessException(StringTable.aFc(), e);
            }
        }

        /// <summary>
        /// Builds the select in three steps. First, the base command is chosen, with useAlternate
        /// checked before includeAll. Second, when includeAll is false, one clause is appended.
        /// Third, unless skipFilter is set, a filter clause is appended, and its text depends on
        /// useAlternate. For example, useAlternate true, includeAll false and skipFilter false
        /// gives the alternate base plus both clauses. No transaction is attached.
        /// </summary>
        public static void LoadRecords(Guid ownerId, bool includeAll, global::CreditorRegistry.CreditorRegistryDataSet data, bool setEndDates = false, bool skipFilter = false, DateTime CalculateRestDate = default(DateTime), bool useAlternate = false)
        {
            global::App.Data2.ChildAdapter adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);

            try
            {
                if (useAlternate)
                {
                    adapter.lhn.SelectCommand = adapter.k();
                }
                else if (includeAll)
                {
                    adapter.lhn.SelectCommand = adapter.j();
                }
                else
                {
                    adapter.lhn.SelectCommand = adapter.J();
                }
                // This check runs for the alternate command too, so includeAll still decides the
                // extra clause when useAlternate is set.
                if (!includeAll)
                {
                    IDbCommand command = adapter.lhn.SelectCommand;
                    command.CommandText = command.CommandText + StringTable.aFy();
                }
                if (!skipFilter)
                {
                    if (useAlternate)
                    {
                        IDbCommand command = adapter.lhn.SelectCommand;
                        command.CommandText = command.CommandText + StringTable.aFZ();
                    }
                    else
                    {
                        IDbCommand command = adapter.lhn.SelectCommand;
                        command.CommandText = command.CommandText + StringTable.aFp();
                    }
                }
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.WX(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(ownerId)));
                adapter.lhn.Fill(data);
                if (setEndDates)
                {
                    // CalculateRestDate defaults to default(DateTime), which is DateTime.MinValue,
                    // when the caller omits it. useAlternate is also passed on here.
                    SetClaimEndDates(setEndDates, data, CalculateRestDate, useAlternate);
                }
            }
            catch (Exception exc)
            {
                ProjectData.SetProjectError(exc);
                Exception e = exc;
                // There is no transaction here, so failures are only wrapped and rethrown.
                throw new global::DataSync.DataAccessException(StringTable.aFz(), e);
            }
        }

        /// <summary>
        /// Appends two StringTable clauses to the base command, binds projectId and fills data. It
        /// then always runs SetClaimEndDates at restDate. The second clause is the same fragment
        /// LoadRecords appends for its non-alternate filter.
        /// </summary>
        public static void LoadWithRestDate(global::CreditorRegistry.CreditorRegistryDataSet data, DateTime restDate, Guid projectId)
        {
            global::App.Data2.ChildAdapter adapter;
            adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
            try
            {
                adapter.lhn.SelectCommand = adapter.K();
                IDbCommand command = adapter.lhn.SelectCommand;
                command.CommandText = command.CommandText + StringTable.afA();
                command = adapter.lhn.SelectCommand;
                command.CommandText = command.CommandText + StringTable.aFp();
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(projectId)));
                adapter.lhn.Fill(data);
                SetClaimEndDates(true, data, restDate, false);
            }
            catch (Exception exception1)
            {
                ProjectData.SetProjectError(exception1);
                Exception exception = exception1;
                throw new global::DataSync.DataAccessException(StringTable.afa(), exception);
            }
        }

        /// <summary>
        /// Loads through LoadRecords with includeAll false, filtering on, no end dates and the
        /// standard command, then runs RefreshClaims on the result. A DataAccessException thrown by
        /// LoadRecords is wrapped a second time here.
        /// </summary>
        public static void LoadAll(Guid ownerId, global::CreditorRegistry.CreditorRegistryDataSet data)
        {
            try
            {
                LoadRecords(ownerId, false, data, false, false, DateTime.MinValue, false);
                RefreshClaims(data);
            }
            catch (Exception exc)
            {
                ProjectData.SetProjectError(exc);
                Exception e = exc;
                throw new global::DataSync.DataAccessException(StringTable.afB(), e);
            }
        }

        /// <summary>
        /// Uses the same base command as LoadRecords with includeAll false, but appends neither
        /// clause, so only ownerId filters the select. The transaction is attached only when one is
        /// given.
        /// </summary>
        public static void LoadByOwner(Guid ownerId, global::CreditorRegistry.CreditorRegistryDataSet data, IDbTransaction transaction = null)
        {
            global::App.Data2.ChildAdapter adapter;
            adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
            try
            {
                adapter.lhn.SelectCommand = adapter.J();
                if (transaction != null)
                    adapter.lhn.SelectCommand.Transaction = transaction;
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.WX(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(ownerId)));
                adapter.lhn.Fill(data);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                throw new global::DataSync.DataAccessException(StringTable.aFz(), e);
            }
        }

        /// <summary>
        /// Fills rows for linkId. The transaction is attached only when given, and otherwise the
        /// command runs outside any transaction.
        /// </summary>
        public static void LoadByLink(Guid linkId, global::CreditorRegistry.CreditorRegistryDataSet data, IDbTransaction transaction = null)
        {
            global::App.Data2.ChildAdapter adapter;
            adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
            try
            {
                adapter.lhn.SelectCommand = adapter.L();
                if (transaction != null)
                    adapter.lhn.SelectCommand.Transaction = transaction;
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.afb(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(linkId)));
                adapter.lhn.Fill(data);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                throw new global::DataSync.DataAccessException(StringTable.afC(), e);
            }
        }

        /// <summary>
        /// Returns the command's scalar plus one, filtered by projectId and kind, and by ownerId
        /// when it is not Guid.Empty. For example, 41 gives 42, and DBNull gives 1. A value that
        /// cannot be converted to long, or long.MaxValue, which overflows in the checked addition,
        /// also yields 1.
        /// </summary>
        public static long NextSequence(Guid projectId, Guid ownerId, byte kind, IDbTransaction transaction = null)
        {
            global::App.Data2.ChildAdapter adapter;
            adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
            try
            {
                // Guid.Empty means no owner. In that case neither the owner clause nor the owner
                // parameter is added, so the two stay in step.
                bool hasOwner = ownerId != Guid.Empty;
                adapter.lhn.SelectCommand = adapter.m();
                if (transaction != null)
                    adapter.m().Transaction = transaction;
                if (hasOwner)
                {
                    IDbCommand command = adapter.lhn.SelectCommand;
                    command.CommandText = command.CommandText + StringTable.afc();
                }
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(projectId)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.yQ(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(kind)));
                if (hasOwner)
                {
                    global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.acb(), ownerId);
                }
                // ExecuteScalar returns the first column of the first row. Its value is inspected
                // in the inner try block.
                object Value = RuntimeHelpers.GetObjectValue(adapter.lhn.SelectCommand.ExecuteScalar());
                try
                {
                    // Conversion and overflow errors are caught by the inner handler, which
                    // returns 1 instead of reaching the outer wrapper.
                    if (Information.IsDBNull(RuntimeHelpers.GetObjectValue(Value)))
                    {
                        return 1L;
                    }
                    return checked(Conversions.ToLong(Value) + 1L);
                }
                catch (Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    long result = 1L;
                    // The project error is cleared because the exception is handled here and not
                    // rethrown.
                    ProjectData.ClearProjectError();
                    return result;
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                throw new global::DataSync.DataAccessException(StringTable.afD(), e);
            }
        }

        /// <summary>
        /// Picks the command by subKind and kind. subKind 0 uses one base command, with an owner
        /// clause when ownerId is set. subKind 3 with kind 3, 10, 43, 44 or 50 uses a second
        /// command. kind 2 with any nonzero subKind uses a third. Everything else falls back to the
        /// first command without the owner clause. For example, kind 44 with subKind 3 takes the
        /// second command, and kind 44 with subKind 1 takes the fallback. The result is computed as
        /// in NextSequence.
        /// </summary>
        public static long NextSequenceWithType(Guid projectId, byte kind, byte subKind, Guid ownerId, IDbTransaction transaction = null)
        {
            global::App.Data2.ChildAdapter adapter;
            adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
            try
            {
                bool hasOwner = ownerId != Guid.Empty;
                if (subKind == 0)
                {
                    adapter.lhn.SelectCommand = adapter.N();
                    if (hasOwner)
                    {
                        IDbCommand command = adapter.lhn.SelectCommand;
                        command.CommandText = command.CommandText + StringTable.afd();
                    }
                }
                else if ((kind == 3 || kind == 10 || kind == 43 || kind == 44 || kind == 50) && subKind == 3)
                {
                    adapter.lhn.SelectCommand = adapter.n();
                }
                else if (kind == 2)
                {
                    adapter.lhn.SelectCommand = adapter.O();
                }
                else
                {
                    adapter.lhn.SelectCommand = adapter.N();
                }
                if (transaction != null)
                    adapter.lhn.SelectCommand.Transaction = transaction;
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(projectId)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.yQ(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(kind)));
                // subKind is always bound, including on the subKind 0 branch, where it is bound as
                // 0.
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.yq(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(subKind)));
                // The owner parameter is added whenever ownerId is set, whichever command was
                // chosen.
                if (hasOwner)
                {
                    global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.acb(), ownerId);
                }
                object Value = RuntimeHelpers.GetObjectValue(adapter.lhn.SelectCommand.ExecuteScalar());
                try
                {
                    // DBNull, a failed conversion and overflow in the checked addition all return
                    // 1, as in NextSequence.
                    if (Information.IsDBNull(RuntimeHelpers.GetObjectValue(Value)))
                    {
                        return 1L;
                    }
                    return checked(Conversions.ToLong(Value) + 1L);
                }
                catch (Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    long result = 1L;
                    ProjectData.ClearProjectError();
                    return result;
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                throw new global::DataSync.DataAccessException(StringTable.afE(), e);
            }
        }

        /// <summary>
        /// Chooses one of three commands. primaryCode wins when nonzero, then secondaryCode, then a
        /// third command. b carries the chosen code, or 0 for the third command. For example,
        /// primary 0 and secondary 5 pick the second command with b = 5. The calendar day of date
        /// is bound to two separate parameters. No transaction is attached.
        /// </summary>
        public static void LoadDailyEntries(Guid projectId, byte kind, DateTime date, byte primaryCode, byte secondaryCode, global::CreditorRegistry.CreditorRegistryDataSet data)
        {
            global::App.Data2.ChildAdapter adapter;
            adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
            try
            {
                byte b = 0;
                if (primaryCode > 0)
                {
                    adapter.lhn.SelectCommand = adapter.p();
                    b = primaryCode;
                }
                else if (secondaryCode > 0)
                {
                    adapter.lhn.SelectCommand = adapter.P();
                    b = secondaryCode;
                }
                else
                {
                    adapter.lhn.SelectCommand = adapter.o();
                }
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(projectId)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.yQ(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(kind)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.aFC(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(date.Date)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.afe(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(date.Date)));
                // b is bound with every command, even the third, where it stays 0.
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.yq(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(b)));
                adapter.lhn.Fill(data);
            }
            catch (Exception exc)
            {
                ProjectData.SetProjectError(exc);
                Exception e = exc;
                throw new global::DataSync.DataAccessException(StringTable.afC(), e);
            }
        }

        /// <summary>
        /// Follows the same primary, secondary, fallback choice as LoadDailyEntries, with its own
        /// three commands. It also adds an ownerId parameter right after projectId. The same
        /// calendar day is again bound twice, and no transaction is attached.
        /// </summary>
        public static void LoadDailyEntriesForOwner(Guid projectId, Guid ownerId, byte kind, DateTime date, byte primaryCode, byte secondaryCode, global::CreditorRegistry.CreditorRegistryDataSet data)
        {
            global::App.Data2.ChildAdapter adapter;
            adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
            try
            {
                byte b = 0;
                if (primaryCode > 0)
                {
                    adapter.lhn.SelectCommand = adapter.S();
                    b = primaryCode;
                }
                else if (secondaryCode > 0)
                {
                    adapter.lhn.SelectCommand = adapter.r();
                    b = secondaryCode;
                }
                else
                {
                    adapter.lhn.SelectCommand = adapter.Q();
                }
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(projectId)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.wK(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(ownerId)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.yQ(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(kind)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.aFC(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(date.Date)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.afe(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(date.Date)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.yq(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(b)));
                adapter.lhn.Fill(data);
            }
            catch (Exception exc)
            {
                ProjectData.SetProjectError(exc);
                Exception e = exc;
                throw new global::DataSync.DataAccessException(StringTable.afC(), e);
            }
        }

        /// <summary>
        /// Creates a new data set when data is null and returns whichever one was filled, so
        /// callers can rely on the return value in both cases. Both date parameters take
        /// DateTime.Now, read separately and with the time of day kept, unlike the daily loaders
        /// that bind date.Date.
        /// </summary>
        public static global::CreditorRegistry.CreditorRegistryDataSet FetchEntity(Guid projectId, Guid ownerId, global::CreditorRegistry.CreditorRegistryDataSet data = null)
        {
            global::App.Data2.ChildAdapter adapter;
            adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
            try
            {
                if (data == null)
                {
                    data = new global::CreditorRegistry.CreditorRegistryDataSet();
                }
                adapter.lhn.SelectCommand = adapter.q();

                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(projectId)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.wK(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(ownerId)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.aFC(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(DateTime.Now)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.afe(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(DateTime.Now)));
                adapter.lhn.Fill(data);
                return data;
            }
            catch (Exception exc)
            {
                ProjectData.SetProjectError(exc);
                Exception e = exc;
                throw new global::DataSync.DataAccessException(StringTable.afF(), e);
            }
        }

        /// <summary>
        /// Fills data with rows matched by projectId and ownerId only, on no transaction. Failures
        /// are wrapped with the same StringTable message as LoadByLink and the daily loaders.
        /// </summary>
        public static void LoadByPair(Guid projectId, Guid ownerId, global::CreditorRegistry.CreditorRegistryDataSet data)
        {
            global::App.Data2.ChildAdapter adapter;
            adapter = new global::App.Data2.ChildAdapter(ref global::App.Data4.DbConnectionManager.Connection);
            try
            {
                adapter.lhn.SelectCommand = adapter.u();
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.LocalText649(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(projectId)));
                global::App.Data4.DbAdapterHelper.AddValueParameter(adapter.lhn.SelectCommand, StringTable.wK(), RuntimeHelpers.GetObjectValue(global::App.Data4.RecordHelper.ToDbValue(ownerId)));
                adapter.lhn.Fill(data);
            }
            catch (Exception exc)
            {
                ProjectData.SetProjectError(exc);
                Exception e = exc;
                throw new global::DataSync.DataAccessException(StringTable.afC(), e);
            }
        }
    }
}
