/*
 * Holds the data for one record, identified by a Guid, and loads each piece from the database the
 * first time it is read, then caches it for the life of the object. Most properties use the same
 * pattern: check the field, take the shared SyncLock, check again, then open a connection from
 * configuration, load the data and store it. Many sets are loaded by RecordId. Others depend on
 * AccountLink, which is found in Household or loaded by RecordId, and on PortfolioLink, whose id
 * comes from AccountLink. Setters let callers supply preloaded data. The query and Find methods at
 * the end filter the cached sets in memory, and some Find methods load single rows on demand.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using GARTARO.DBHelpers;
using GARTARO.Domain;
using OBVEVO.Domain.DebtorFamily;
using OBVEVO.Domain.FA;
using OBVEVO.Domain.PersonalProperty;
using App.Data4;
using App.Formats2;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;
using Persistence;
using Reporting2;
using Reports2;

namespace App.Core {
    public class PersonalPropertyContext {
        /// <summary>
        /// Key for every load made directly by record; it is fixed in the constructor and has no
        /// setter.
        /// </summary>
        private readonly Guid recordId;
        private ManagerProcedureDataSet household;
        private ManagerProcedureDataSet.ManagerProcedureRow accountLink;
        private ManagerDataSet account;
        private ManagerDataSet.ManagerRow ownerLink;
        private DebtorTable portfolio;
        private DebtorTable.DebtorRow portfolioLink;
        private DebtorBankCardDataSet loans;
        private AccountSet valuations;
        private AccountDataSet assets;
        private InternalDataSet policies;
        private IList<PersonalPropertyItem> personalProperties;
        private DebtAccount contracts;
        private BankContactCollection schedules;
        private ManagerProcedureTeamDataSet documents;
        private ItemGroup reconciliations;
        /// <summary>
        /// Nullable so that "not yet looked up" can be told apart from a real enum value; the
        /// Occupancy getter uses HasValue for this.
        /// </summary>
        private RecordHelper.OwnershipType2? occupancy;
        private DebtorsDataSet commitments;
        private CreditorRegistryDataSet statements;
        private MailOutDataSet payments;
        private IncomingMailDataSet ownerships;
        private DataSync.ReportDataSet invoices;
        private Результаты assessment;
        private App.Data4.ReportDataSet adjustments;
        private RecordSet.CreditorMeetingRow primaryRecord;
        private RecordSet records;
        private List<DebtorFamilyModel> debtorFamilyMembers;
        /// <summary>
        /// Single lock shared by every lazy property and Find method, so two threads never load the
        /// same member at once. Because it is public, outside code can take the same lock around
        /// several reads. C# locks are re-entrant, so getters that read other lazy properties while
        /// holding this lock, such as Loans reading PortfolioLink, do not deadlock on the same
        /// thread.
        /// </summary>
        public object SyncLock = new object();

        public PersonalPropertyContext(Guid recordId) {
            this.recordId = recordId;
        }

        public Guid RecordId { get { return recordId; } }

        /// <summary>
        /// Plain field access with no lazy load. AccountLink fills it from the database when it is
        /// still null or holds no row for RecordId. Replacing it later does not reset an
        /// AccountLink that is already cached.
        /// </summary>
        public ManagerProcedureDataSet Household {
            get { return household; }
            set { household = value; }
        }

        /// <summary>
        /// Plain field access. OwnerLink searches it first and replaces it with a freshly loaded
        /// set when no row matches.
        /// </summary>
        public ManagerDataSet Account {
            get { return account; }
            set { account = value; }
        }

        /// <summary>
        /// Plain field access. PortfolioLink searches it and replaces it when no row matches the id
        /// taken from AccountLink.
        /// </summary>
        public DebtorTable Portfolio {
            get { return portfolio; }
            set { portfolio = value; }
        }

        public DebtorBankCardDataSet Loans {
            // The first null check skips the lock on the common path once the set is loaded. The
            // second check under the lock stops a second thread from loading again after it waited
            // on the lock. Setting the property to null makes the next read load it anew.
            get {
                if (loans == null) {
                    lock (SyncLock) {
                        if (loans != null) { return loans; }
                        // Keyed by PortfolioLink.A rather than RecordId, so this can trigger the
                        // AccountLink and PortfolioLink loads first, all within the same lock.
                        using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig()) { loans = RecordStore.LoadById(this.PortfolioLink.A, connection); }
                    }
                }
                return loans;
            }
            set { loans = value; }
        }

        public AccountSet Valuations {
            get {
                if (valuations == null) {
                    lock (SyncLock) {
                        if (valuations != null) { return valuations; }
                        // Same key as Loans: it reads PortfolioLink.A, which may itself load
                        // AccountLink and the portfolio.
                        using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig()) { valuations = EntryRepository.LoadById(this.PortfolioLink.A, connection); }
                    }
                }
                return valuations;
            }
            set { valuations = value; }
        }

        public AccountDataSet Assets {
            get {
                if (assets == null) {
                    lock (SyncLock) {
                        if (assets != null) { return assets; }
                        // The null argument is passed through unchanged. The connection is
                        // disposed as soon as the load returns, so the cached set is detached
                        // data.
                        using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig()) { assets = AccountRepository.LoadAccountDataOnConnection(this.RecordId, null, connection); }
                    }
                }
                return assets;
            }
            set { assets = value; }
        }

        public InternalDataSet Policies {
            get {
                if (policies == null) {
                    lock (SyncLock) {
                        if (policies != null) { return policies; }
                        // Loads by RecordId with an empty Guid and true as the other arguments.
                        // GetPolicyItemsForRecord, GetActivePolicyItems and GetFilteredPolicyItems
                        // all filter this cached set.
                        using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig()) { policies = AccountRepository2.LoadPostedRows(this.RecordId, default(Guid), true, connection); }
                    }
                }
                return policies;
            }
            set { policies = value; }
        }

        public IList<PersonalPropertyItem> PersonalProperties {
            get {
                if (personalProperties == null) {
                    lock (SyncLock) {
                        if (personalProperties != null) { return personalProperties; }
                        // The service is built with an empty Guid and used only for this one call.
                        // GetPersonalPropertiesForGroup filters the list it returns.
                        using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig()) { personalProperties = new PersonalPropertyService(connection, default(Guid)).GetItems(this.RecordId); }
                    }
                }
                return personalProperties;
            }
            set { personalProperties = value; }
        }

        public RecordHelper.OwnershipType2 Occupancy {
            get {
                // Checks HasValue instead of null because the field is a nullable enum.
                if (!occupancy.HasValue) {
                    lock (SyncLock) {
                        if (occupancy.HasValue) { return occupancy.Value; }
                        // Depends on AccountLink.a, so reading occupancy first may load Household.
                        occupancy = RecordHelper.FindAssetType(this.AccountLink.a, null);
                    }
                }
                return occupancy.Value;
            }
            set { occupancy = value; }
        }

        /// <summary>
        /// True for any of the three values e, E or F. The three Is properties below each test for
        /// exactly one of them.
        /// </summary>
        public bool IsRestrictedOccupancy { get { return this.Occupancy == RecordHelper.OwnershipType2.e || this.Occupancy == RecordHelper.OwnershipType2.E || this.Occupancy == RecordHelper.OwnershipType2.F; } }

        public bool IsTenanted { get { return this.Occupancy == RecordHelper.OwnershipType2.F; } }

        public bool IsLeasehold { get { return this.Occupancy == RecordHelper.OwnershipType2.E; } }

        public bool IsFreehold { get { return this.Occupancy == RecordHelper.OwnershipType2.e; } }

        /// <summary>
        /// Returns whatever ProcedureHelper.IsFlagSet gives for IsRestrictedOccupancy, so it
        /// changes whenever Occupancy changes.
        /// </summary>
        public bool IsEligibleForTenancy { get { return ProcedureHelper.IsFlagSet(this.IsRestrictedOccupancy); } }

        /// <summary>
        /// Uses DateValue13 when column 36 is not null and falls back to DateValue1 otherwise. Each
        /// read goes through AccountLink, so the first read may load Household. GetPaymentsInPeriod
        /// reads this once for each row it tests.
        /// </summary>
        public DateTime ValuationDate { get { if (!this.AccountLink.IsColumn36Null()) { return this.AccountLink.DateValue13; } return this.AccountLink.DateValue1; } }

        public DebtAccount Contracts {
            get {
                if (contracts == null) {
                    lock (SyncLock) {
                        if (contracts != null) { return contracts; }
                        // Loads by record with an empty search text and null as the third
                        // argument. GetContractItems filters the result.
                        using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig()) { contracts = RecordRepository2.SearchByText(this.RecordId, string.Empty, null, connection); }
                    }
                }
                return contracts;
            }
            set { contracts = value; }
        }

        public ItemGroup Reconciliations {
            get {
                if (reconciliations == null) {
                    lock (SyncLock) {
                        if (reconciliations != null) { return reconciliations; }
                        // Loads every row from BalanceRepository and keeps only those that pass
                        // BelongsToRecord. The filtering happens in memory, not in the query.
                        using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig()) {
                            ItemGroup loadedGroup = new ItemGroup();
                            List<ItemGroup.AssetCategoryRow> rows = BalanceRepository.LoadAll(connection).A.Where(BelongsToRecord).ToList();
                            // CopyToDataTable throws when the sequence is empty, so an empty
                            // filter result leaves loadedGroup as an empty set instead of failing.
                            if (rows.Count > 0) { loadedGroup.A.Merge(rows.CopyToDataTable()); }
                            reconciliations = loadedGroup;
                        }
                    }
                }
                return reconciliations;
            }
            set { reconciliations = value; }
        }

        public BankContactCollection Schedules {
            get {
                if (schedules == null) {
                    lock (SyncLock) {
                        if (schedules != null) { return schedules; }
                        // No database read happens here. The collection starts empty and grows as
                        // FindSchedule merges rows in for each id it cannot find.
                        schedules = new BankContactCollection();
                    }
                }
                return schedules;
            }
            set { schedules = value; }
        }

        public ManagerProcedureTeamDataSet Documents {
            get {
                if (documents == null) {
                    lock (SyncLock) {
                        if (documents != null) { return documents; }
                        // Loaded by RecordId and cached like the other sets.
                        using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig()) { documents = ContractRepository.LoadContractSet(this.RecordId, connection); }
                    }
                }
                return documents;
            }
            set { documents = value; }
        }

        public DebtorsDataSet Commitments {
            get {
                if (commitments == null) {
                    lock (SyncLock) {
                        if (commitments != null) { return commitments; }
                        // Passes null as the middle argument and loads by RecordId.
                        using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig()) { commitments = OrderDataAccess.FetchByIdOnConnection(this.RecordId, null, connection); }
                    }
                }
                return commitments;
            }
            set { commitments = value; }
        }

        public CreditorRegistryDataSet Statements {
            get {
                if (statements == null) {
                    lock (SyncLock) {
                        if (statements != null) { return statements; }
                        using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig()) {
                            // Built in three steps on one connection. It first loads the filtered
                            // set, then fills more data into the same set, then merges in the
                            // ledger set. Where tables have primary keys, DataSet.Merge updates
                            // matching rows from the ledger data, so the ledger is applied last.
                            CreditorRegistryDataSet loadedSet = AmountQueries.LoadByIdFiltered(this.RecordId, false, connection);
                            DataSetLoader2.LoadDataSetOnConnection(this.RecordId, loadedSet, connection);
                            CreditorRegistryDataSet ledger = LedgerRepository.LoadByGuidOnConnection(this.RecordId, connection);
                            loadedSet.Merge(ledger);
                            // Assigned only after all three steps finish. Another thread that
                            // passes the first null check therefore never sees a half-built set.
                            statements = loadedSet;
                        }
                    }
                }
                return statements;
            }
            set { statements = value; }
        }

        public MailOutDataSet Payments {
            get {
                if (payments == null) {
                    lock (SyncLock) {
                        if (payments != null) { return payments; }
                        // Loaded by RecordId. GetPaidPayments and GetPaymentsInPeriod filter the
                        // cached set.
                        using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig()) { payments = RecordRepository3.LoadByGuidOn(this.RecordId, connection); }
                    }
                }
                return payments;
            }
            set { payments = value; }
        }

        public IncomingMailDataSet Ownerships {
            get {
                if (ownerships == null) {
                    lock (SyncLock) {
                        if (ownerships != null) { return ownerships; }
                        // Loaded by RecordId. GetActiveOwnerships filters the cached set.
                        using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig()) { ownerships = DocumentRepository.GetDocumentsWithConnection(this.RecordId, connection); }
                    }
                }
                return ownerships;
            }
            set { ownerships = value; }
        }

        public DataSync.ReportDataSet Invoices {
            get {
                if (invoices == null) {
                    lock (SyncLock) {
                        if (invoices != null) { return invoices; }
                        // This is the full set for the record. FindInvoiceLine merges extra single
                        // rows into it later.
                        using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig()) { invoices = ActionRepository.FindActionsByProcessOn(this.RecordId, connection); }
                    }
                }
                return invoices;
            }
            set { invoices = value; }
        }

        public Результаты Assessment {
            get {
                if (assessment == null) {
                    lock (SyncLock) {
                        if (assessment != null) { return assessment; }
                        // The connection is the first argument here, unlike most of the other
                        // loads.
                        using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig()) { assessment = AnalysisResultsStore.LoadResults(connection, this.RecordId); }
                    }
                }
                return assessment;
            }
            set { assessment = value; }
        }

        public App.Data4.ReportDataSet Adjustments {
            get {
                if (adjustments == null) {
                    lock (SyncLock) {
                        if (adjustments != null) { return adjustments; }
                        // Keyed by AccountLink.B, the same id PortfolioLink uses to find the
                        // portfolio row.
                        using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig()) { adjustments = RecordRepository.LoadByIdOnConnection(this.AccountLink.B, connection); }
                    }
                }
                return adjustments;
            }
            set { adjustments = value; }
        }

        public RecordSet.CreditorMeetingRow PrimaryRecord {
            get {
                if (primaryRecord == null) {
                    lock (SyncLock) {
                        if (primaryRecord != null) { return primaryRecord; }
                        // Keeps only the first Stage0 row. If there is none, the field stays null
                        // and every later read queries again.
                        using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig()) { RecordSet set = BulletinRepository.FetchWithConnection(this.RecordId, ProcedureStage.Stage0, connection); primaryRecord = set.A.FirstOrDefault(); }
                    }
                }
                return primaryRecord;
            }
            set { primaryRecord = value; }
        }

        public RecordSet Records {
            get {
                if (records == null) {
                    lock (SyncLock) {
                        if (records != null) { return records; }
                        // Loads every stage for the record. FindPrimaryRecord and GetRecordsByType
                        // filter this set, while PrimaryRecord makes its own Stage0 query.
                        using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig()) { records = BulletinRepository.FetchByIdWithConnection(this.RecordId, connection); }
                    }
                }
                return records;
            }
            set { records = value; }
        }

        public List<DebtorFamilyModel> DebtorFamilyMembers {
            get {
                // Unlike the other properties, this one takes the lock on every read, even after
                // the list is loaded.
                lock (SyncLock) {
                    if (debtorFamilyMembers == null) {
                        // Children come first, then the active members for the same debtor id from
                        // PortfolioLink.A. Concat keeps that order and does not remove an entry
                        // that appears in both results.
                        using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig()) { DebtorFamilyRepository repository = new DebtorFamilyRepository(connection); debtorFamilyMembers = repository.GetChildrenByDebtor(this.PortfolioLink.A, null).Concat(repository.GetActiveByDebtor(this.PortfolioLink.A, null)).ToList(); }
                    }
                    return debtorFamilyMembers;
                }
            }
            // Assigning null makes the next read load the list again.
            set { debtorFamilyMembers = value; }
        }

        public ManagerProcedureDataSet.ManagerProcedureRow AccountLink {
            get {
                if (accountLink == null) {
                    lock (SyncLock) {
                        // Searches for a row whose IdentifierValue4 equals RecordId, so a
                        // Household supplied through the setter is used when it already holds this
                        // record's row. The result overwrites the field even if another thread has
                        // already set it, which is why there is no second null check here.
                        accountLink = (this.Household == null ? null : this.Household.A.FirstOrDefault(IsOwnRow));
                        if (accountLink != null) { return accountLink; }
                        // When nothing matches, the whole Household is replaced by a fresh load
                        // for RecordId, and its first row is taken without matching it again. A
                        // load with no rows leaves accountLink null, so the next read tries again.
                        using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig()) { household = ProcedureService.LoadProcedure(this.RecordId, connection, null); accountLink = this.Household.A.FirstOrDefault(); }
                    }
                }
                return accountLink;
            }
        }

        public ManagerDataSet.ManagerRow OwnerLink {
            get {
                if (ownerLink == null) {
                    lock (SyncLock) {
                        // Reading AccountLink here may load Household first.
                        Guid managerId = this.AccountLink.A;
                        // Matches Column01 against the id taken from AccountLink, so an Account
                        // set from outside is reused only when it contains that row.
                        ownerLink = (this.Account == null ? null : this.Account.Managers.FirstOrDefault(row => row.Column01 == managerId));
                        if (ownerLink != null) { return ownerLink; }
                        // Replaces Account with the loaded set and takes its first row without
                        // filtering it again.
                        using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig()) { account = DebtorRepository2.A(managerId, connection); ownerLink = this.Account.Managers.FirstOrDefault(); }
                    }
                }
                return ownerLink;
            }
        }

        public DebtorTable.DebtorRow PortfolioLink {
            get {
                if (portfolioLink == null) {
                    lock (SyncLock) {
                        Guid portfolioId = this.AccountLink.B;
                        // Reuses a Portfolio supplied through the setter only when it holds the
                        // row with the id from AccountLink.B. Otherwise the set is loaded by that
                        // id and its first row is taken.
                        portfolioLink = (this.Portfolio == null ? null : this.Portfolio.A.FirstOrDefault(row => row.A == portfolioId));
                        if (portfolioLink != null) { return portfolioLink; }
                        using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig()) { portfolio = DebtorRepository.LoadDebtorOnConnection(portfolioId, connection); portfolioLink = this.Portfolio.A.FirstOrDefault(); }
                    }
                }
                return portfolioLink;
            }
        }

        public IList<DebtAccount.ItemListRow> GetContractItems(Guid id) {
            // Keeps rows whose L equals the given id and for which ax() returns false. The first
            // call loads Contracts, and each call returns a new list.
            return this.Contracts.A.Where(row => !row.ax() && row.L == id).ToList();
        }

        public IList<PersonalPropertyItem> GetPersonalPropertiesForGroup(Guid groupId) {
            // Matches on GroupId only. An unknown group gives an empty list, not null.
            return this.PersonalProperties.Where(item => item.GroupId == groupId).ToList();
        }

        /// <summary>
        /// These two methods split the cached Reconciliations rows on the flag f. Together they
        /// return every row once, and they are evaluated lazily each time they are enumerated.
        /// </summary>
        public IEnumerable<ItemGroup.AssetCategoryRow> GetUnflaggedReconciliations() { return this.Reconciliations.A.Where(row => !row.f); }
        public IEnumerable<ItemGroup.AssetCategoryRow> GetFlaggedReconciliations() { return this.Reconciliations.A.Where(row => row.f); }

        /// <summary>
        /// Looks up the cache first under a short lock, then again under the lock before loading,
        /// since another thread may have loaded the id in between.
        /// </summary>
        public BankContactCollection.ContactRow FindSchedule(Guid id) {
            BankContactCollection.ContactRow result;
            // The first lookup is taken under the lock as well, because Merge calls made by other
            // threads change the same collection.
            lock (SyncLock) { result = this.Schedules.A.FirstOrDefault(row => row.A == id); }
            if (result == null) {
                lock (SyncLock) {
                    result = this.Schedules.A.FirstOrDefault(row => row.A == id);
                    if (result != null) { return result; }
                    using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig()) {
                        // Each id missing from the cache costs one database load. The loaded rows
                        // are merged in so that later calls find them without a query.
                        BankContactCollection loaded = AddressRepository.LoadByKey(id, null, connection);
                        this.Schedules.Merge(loaded);
                    }
                    // Looks again after the merge. If the load held no row with this id, the
                    // result is null and the next call for that id loads again.
                    result = this.Schedules.A.FirstOrDefault(row => row.A == id);
                }
            }
            return result;
        }

        public CreditorRegistryDataSet.CreditorRegistryRow FindStatementLine(Guid id) {
            // The first lookup runs without the lock and may load Statements through its lazy
            // getter.
            CreditorRegistryDataSet.CreditorRegistryRow result = this.Statements.a.FirstOrDefault(row => row.Identifier == id);
            if (result == null) {
                lock (SyncLock) {
                    result = this.Statements.a.FirstOrDefault(row => row.Identifier == id);
                    if (result != null) { return result; }
                    CreditorRegistryDataSet loaded = new CreditorRegistryDataSet();
                    using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig()) {
                        // Fills a new, separate set instead of merging into Statements. The
                        // returned row therefore belongs to that set, and a later call for the
                        // same id loads it again.
                        AmountQueries.FillLogged(id, loaded, null, connection);
                    }
                    result = loaded.a.FirstOrDefault(row => row.Identifier == id);
                }
            }
            return result;
        }

        public DataSync.ReportDataSet.ReportItemRow FindInvoiceLine(Guid id) {
            DataSync.ReportDataSet.ReportItemRow result;
            // Same two-step lookup as FindSchedule: a short locked check, then a second check and
            // the load under one lock.
            lock (SyncLock) { result = this.Invoices.A.FirstOrDefault(row => row.a == id); }
            if (result == null) {
                lock (SyncLock) {
                    result = this.Invoices.A.FirstOrDefault(row => row.a == id);
                    if (result != null) { return result; }
                    using (IDbConnection connection = DbConnectionUtils.GetAndOpenConnectionByConfig()) {
                        // Loads only the action for this record and id, then merges it into the
                        // cached Invoices so later calls find it in memory.
                        DataSync.ReportDataSet loaded = ActionRepository.FindAction(this.RecordId, id, connection);
                        this.Invoices.Merge(loaded);
                    }
                    result = this.Invoices.A.FirstOrDefault(row => row.a == id);
                }
            }
            return result;
        }

        public AccountDataSet.AccountRow FindAccountingGroup(AccountingGroupsEnum group) {
            // Compares the row's d value with the enum cast to int and returns the first match, or
            // null when no group matches.
            return this.Assets.Accounts.FirstOrDefault(row => row.d == (int)group);
        }

        public IEnumerable<InternalDataSet.InternalDataRow> GetPolicyItemsForRecord(Guid id) {
            // Because && binds tighter than ||, a row must match the id and then pass one of two
            // tests. Either Count is 1 and IsReadOnly is true, or Count is 3 with a positive
            // UnitPrice and IsLocked true. For example, a row with Count 3, UnitPrice 0 and
            // IsLocked true is left out.
            return this.Policies.D.Where(row => row.ProductId == id && (row.Count == 1 && row.IsReadOnly || row.Count == 3 && row.UnitPrice > 0 && row.IsLocked));
        }
        /// <summary>
        /// Keeps rows whose Count is 2 or 3. A Count of 3 appears in both this filter and the one
        /// above.
        /// </summary>
        public IEnumerable<InternalDataSet.InternalDataRow> GetActivePolicyItems() { return this.Policies.D.Where(row => row.Count == 2 || row.Count == 3); }
        /// <summary>
        /// Lowercases each Description before the substring test, so the match ignores the case of
        /// the stored text.
        /// </summary>
        public IEnumerable<InternalDataSet.InternalDataRow> GetFilteredPolicyItems() { return this.Policies.D.Where(row => row.Count == 2 && row.Description.ToLower().Contains(StringTable.dUp())); }

        public RecordSet.CreditorMeetingRow FindPrimaryRecord(Guid id) {
            // Searches the full Records set, not the Stage0 row cached in PrimaryRecord.
            return this.Records.A.FirstOrDefault(row => row.A == id);
        }

        public IEnumerable<RecordSet.CreditorMeetingRow> GetRecordsByType(ProcedureStage stage) {
            // Compares H with the stage cast to int. The sequence is lazy, so it reflects Records
            // at the time it is enumerated.
            return this.Records.A.Where(row => row.H == (int)stage);
        }

        /// <summary>
        /// Keeps the rows whose L flag is true.
        /// </summary>
        public IEnumerable<IncomingMailDataSet.IncomingMailRow> GetActiveOwnerships() { return this.Ownerships.A.Where(row => row.L); }

        /// <summary>
        /// Keeps the rows whose IsTest flag is true.
        /// </summary>
        public IEnumerable<MailOutDataSet.MailOutRow> GetPaidPayments() { return this.Payments.MailOutTable.Where(row => row.IsTest); }

        public IEnumerable<MailOutDataSet.MailOutRow> GetPaymentsInPeriod(DateTime periodEnd) {
            // A row must have IsRetry set and either no CreatedOn or a CreatedOn between
            // ValuationDate and periodEnd, both ends included. If periodEnd is earlier than
            // ValuationDate, only rows with a null CreatedOn pass.
            return this.Payments.MailOutTable.Where(row => row.IsRetry && (row.IsCreatedOnNull() || row.CreatedOn >= this.ValuationDate && row.CreatedOn <= periodEnd));
        }

        public IEnumerable<Guid> GetRecordIdsByCodes(byte[] dCodes, byte[] lCodes) {
            // A row needs its D in dCodes and its d in lCodes. Distinct drops repeated A values.
            // Enumerable.Contains throws on a null array when the sequence is enumerated.
            return this.Statements.A.Where(row => dCodes.Contains(row.D) && lCodes.Contains(row.d)).Select(row => row.A).Distinct();
        }

        public IEnumerable<Guid> GetRecordIdsByCode(byte dCode, byte lCode) {
            // Single-code form of GetRecordIdsByCodes, with the same Distinct on A.
            return this.Statements.A.Where(row => row.D == dCode && row.d == lCode).Select(row => row.A).Distinct();
        }

        public decimal SumStatementAmounts(Guid ownerId) {
            // Adds only rows whose AltId is the owner and whose RegistryId equals ParentId. With
            // no matching rows, Sum returns 0.
            return this.Statements.B.Where(row => row.AltId == ownerId && row.RegistryId == row.ParentId).Sum(row => row.Amount);
        }

        /// <summary>
        /// Used by Reconciliations: a row is kept when K() is true or when c equals RecordId.
        /// </summary>
        private bool BelongsToRecord(ItemGroup.AssetCategoryRow row) { return row.K() || row.c == this.RecordId; }

        /// <summary>
        /// Used by AccountLink to find this record's row among the Household rows that were
        /// supplied.
        /// </summary>
        private bool IsOwnRow(ManagerProcedureDataSet.ManagerProcedureRow row) { return row.IdentifierValue4 == this.RecordId; }
    }
}
