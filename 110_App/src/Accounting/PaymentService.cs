/*
 * Wraps a RecordRepository built on the given connection and turns its results into account
 * lookups, display names, ledger matches and inserts of new account rows. Ledger matching works in
 * two stages. First it searches using the first account's AccountKey as reference. Only if that
 * finds nothing does it search by amount, date and bank, keeping rows whose lowercased
 * Counterparty equals one of the name variants built from FormatPartyName. The organization id
 * given to the constructor is passed to ledger entry lookup, and both ids are written with history
 * rows in SaveNewRows. IsSpecialKind caches its answer in the instance.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using GARTARO.DBHelpers;
using App.Resources;

namespace Accounting
{
    /// <summary>
    /// Класс Адаптера для взаимодействия Логики и БД
    /// </summary>
    class PaymentService
    {
		  /// <summary>
		  /// The four kind ids here are parsed from StringTable text when the service is
		  /// constructed, and new Guid throws FormatException if the text is not a GUID.
		  /// </summary>
		  private readonly Guid compositeNameKindId = new Guid(StringTable.Cvc());
        private readonly Guid balanceKindId = new Guid(StringTable.CWm());
        private readonly Guid procedureKindId = new Guid(StringTable.Or());
        private readonly Guid rowKindId = new Guid(StringTable.CWN());
		  private readonly IDbConnection connection;
        private readonly RecordRepository repository;


       
        private Guid organizationId;// Организация РСВ-Клиент(сертификат)
        private Guid userId;// Пользователь РСВ-Эксперт(сертификат)
        /// <summary>
        /// Null until IsSpecialKind first runs; after that it holds the answer for the rest of the
        /// instance's life.
        /// </summary>
        private bool? isSpecialKind;

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="db">Подключение</param>
        /// <param name="org">Организация РСВ-Клиент(сертификат)</param>
        /// <param name="user">Пользователь РСВ-Эксперт(сертификат)</param>
        public PaymentService(IDbConnection db , Guid org, Guid user)
        {
            connection = db;
            repository = new RecordRepository(connection);
            this.organizationId = org;
            this.userId = user;
        }

        /// <summary>
        /// Получить счета по ключу
        /// </summary>
        /// <param name="accountKey">Ключ</param>
        /// <returns></returns>
        public AccountDataSet LoadPaymentSet(string accountKey)
        {
            // A null or empty key returns an empty set without a repository query, so callers such
            // as GetPrimaryLabelByKey then see zero accounts.
            if(string.IsNullOrEmpty(accountKey))
                return new AccountDataSet();
            return this.repository.FindByName(accountKey);
        }

        
        /// <summary>
        /// Uses the first account found for the key. An empty key or no match throws an Exception
        /// with the StringTable.CWn() message.
        /// </summary>
        public string GetPrimaryLabelByKey(string accountKey)
        {
            AccountDataSet accounts = this.LoadPaymentSet(accountKey);
            if (accounts.Accounts.Count > 0)
                return FormatPartyName(accounts.Accounts.First());
            throw new Exception(StringTable.CWn());
        }

        /// <summary>
        /// Works like GetPrimaryLabelByKey but looks the account up by id, and fails with the
        /// StringTable.CWO() message.
        /// </summary>
        public string GetPrimaryLabel(Guid accountId)
        {
            AccountDataSet accounts = this.repository.FindById(accountId);
            if (accounts.Accounts.Count > 0)
                return FormatPartyName(accounts.Accounts.First());
            throw new Exception(StringTable.CWO());
        }

        
        /// <summary>
        /// Returns null instead of throwing when the id matches no account. FillDocumentById relies
        /// on FillDocument to reject that null.
        /// </summary>
        public AccountDataSet.LinkedRecordInfo FindFirstRow(Guid accountId)
        {
            AccountDataSet accounts = this.repository.FindById(accountId);
            if (accounts.Accounts.Count > 0)
                return accounts.Accounts.First();
            return null;
        }

        public LedgerDataSet FindPaymentByNumber(decimal amount, DateTime date, string description, Guid bankId, string reference)
        {
            return this.repository.LoadTransactionsByReference(amount, date, description, bankId, reference);
        }

        /// <summary>
        /// Empty input gives an empty result. Stage one searches with the first account's
        /// AccountKey as reference and returns any hits unfiltered. Stage two loads candidates
        /// without a reference and keeps only rows whose Counterparty matches a name variant of any
        /// account in the set.
        /// </summary>
        public LedgerDataSet FindMatchingPaymentByRows(decimal amount, DateTime date, string description, Guid bankId, AccountDataSet accounts)
        {
            if (accounts.Accounts.Count == 0)
                return new LedgerDataSet();
            LedgerDataSet result = this.repository.LoadTransactionsByReference(amount, date, description, bankId, accounts.Accounts[0].AccountKey);
            if (result.Ledger.Count > 0)
                return result;
            List<string> variants = this.CollectAccountVariants(accounts);
            result =  this.repository.LoadTransactions(amount, date, description, bankId);
            if (result.Ledger.Count > 0)
            {
                // Walking from the end keeps the indexes of rows not yet visited valid while rows
                // are removed.
                for(int index = result.Ledger.Count - 1 ; index >= 0 ; index--)
                {
                    LedgerDataSet.LedgerRow row = result.Ledger[index];
                    string counterparty = row.Counterparty.ToLower();
                    if (!variants.Contains(counterparty))
                        result.Ledger.RemoveLedgerRow(row);
                }
            }
            return result;
        }

        /// <summary>
        /// Заполнить коллекцию счетов
        /// </summary>
        /// <param name="accounts">Счета</param>
        /// <returns></returns>
        private List<string> CollectAccountVariants(AccountDataSet accounts)
        {
            // For each account, adds the lowercased letter-normalized name and the lowercased
            // abbreviation-expanded name. The plain lowercased name is added only if it differs
            // from both. For example, if normalizing and expanding both leave a name unchanged,
            // that name is added twice and the third add is skipped.
            List<string> variants = new List<string>();
            foreach (AccountDataSet.LinkedRecordInfo account in accounts.Accounts)
            {
                string name = FormatPartyName(account);
                string normalized = global::AmaCore.TextUtils.NormalizeLetters(name).ToLower();
                string expanded = global::AmaCore.TextUtils.ExpandAbbreviations(name).ToLower();
                name = name.ToLower();
                variants.Add(normalized);
                variants.Add(expanded);
                if (name != normalized && name != expanded)
                    variants.Add(name);
            }
            return variants;
        }

        /// <summary>
        /// For the composite-name kind, the three name parts are trimmed and joined with the
        /// StringTable.CachedString710() format, then leading and trailing whitespace is removed
        /// from the result. All other rows use the trimmed Name with abbreviations expanded.
        /// CollectAccountVariants builds match candidates from this same output.
        /// </summary>
        public string FormatPartyName(AccountDataSet.LinkedRecordInfo account)
        {
            string name, namePart2, namePart3, result;
            if (account.KindId == compositeNameKindId)
            {
                name = account?.Name ?? string.Empty;
                namePart2 = account?.NamePart2 ?? string.Empty;
                namePart3 = account?.NamePart3 ?? string.Empty;
                name = name.Trim();
                namePart2 = namePart2.Trim();
                namePart3 = namePart3.Trim();
                result = string.Format(StringTable.CachedString710(), name, namePart2, namePart3).Trim();
            }
            else
                result = global::AmaCore.TextUtils.ExpandAbbreviations(account.Name.Trim());
            return result;
        }


        /// <summary>
        /// The time of day is dropped before matching, so matches go by calendar date.
        /// </summary>
        public LedgerDataSet FindPaymentByPartyName(string accountKey, decimal amount, DateTime date, Guid bankId)
        {
            AccountDataSet accounts = this.LoadPaymentSet(accountKey);
            return this.FindPaymentByRows(accounts, amount, date.Date, bankId);
        }

        /// <summary>
        /// Uses the same two-stage match as FindMatchingPaymentByRows, but over reversal records
        /// and without a description. Here name variants are built only when stage two returns
        /// rows.
        /// </summary>
        public LedgerDataSet FindPaymentByRows(AccountDataSet accounts, decimal amount, DateTime date, Guid bankId)
        {
            if (accounts.Accounts.Count == 0)
                return new LedgerDataSet();
            LedgerDataSet result = this.repository.LoadReversalsByReference(amount, date.Date, bankId, accounts.Accounts[0].AccountKey);
            if (result.Ledger.Count > 0)
                return result;
            result = this.repository.LoadReversals(amount, date.Date, bankId);
            if (result.Ledger.Count > 0)
            {
                List<string> variants =  this.CollectAccountVariants(accounts);
                for (int index = result.Ledger.Count - 1; index >= 0; index--)
                {
                    LedgerDataSet.LedgerRow row = result.Ledger[index];
                    if (!variants.Contains(row.Counterparty.ToLower()))
                        result.Ledger.RemoveLedgerRow(row);
                }
            }
            return result;
        }

        public SummaryDataSet LoadDetails(Guid id)
        {
            return this.repository.GetSummary(id);
        }

        public DetailDataSet LoadAccount(Guid id)
        {
            return this.repository.GetDetail(id);
        }

        public IEnumerable<string> SearchNames(string accountKey)
        {
            return this.repository.ListValues(accountKey);
        }

        /// <summary>
        /// The answer is computed from the first receiver passed and then cached, so later calls
        /// return that value whatever receiver they pass. It is true when the repository's current
        /// owner id for that receiver equals balanceKindId, procedureKindId or rowKindId.
        /// </summary>
        public bool IsSpecialKind(Guid receiver)
        {
            if (!this.isSpecialKind.HasValue)
            {
                Guid ownerId = this.repository.GetCurrentOwnerId(receiver);
                this.isSpecialKind = ownerId == this.balanceKindId || ownerId == this.procedureKindId || ownerId == this.rowKindId;
            }
            return this.isSpecialKind.Value;
        }

        public IList<LedgerEntry> ListPaymentRecords(string accountKey, decimal amount, DateTime date)
        {
            return this.repository.GetLedgerEntries(accountKey, amount, date, this.organizationId);
        }

        public StatementDataSet LoadProfile(Guid id)
        {
            return this.repository.GetStatement(id);
        }
        
        
        /// <summary>
        /// Only rows in the Added state are written. GetChanges returns null when there are none,
        /// and the method then returns without starting a transaction. For each new row the record
        /// is inserted first, then a history entry carrying the organization and user ids from the
        /// constructor.
        /// </summary>
        public void SaveNewRows(AccountDataSet accounts, IDbTransaction transaction = null)
        {
            var added = (AccountDataSet)accounts.GetChanges(DataRowState.Added);
            if (added == null || added.Accounts.Count == 0)
                return;
            // When the caller passes a transaction, the caller owns commit and rollback. Otherwise
            // a ReadCommitted transaction is started here, committed after all rows, or rolled
            // back on the first failure.
            IDbTransaction current = transaction ?? connection.BeginTransaction(IsolationLevel.ReadCommitted);
            try
            {
                foreach (AccountDataSet.LinkedRecordInfo row in added.Accounts)
                {
                    this.repository.InsertContact(row, current);
                    this.repository.InsertHistory(this.organizationId, this.userId, row, current);
                }
                if (transaction==null)
                    current.Commit();
            }
            catch
            {
                if (transaction == null && current != null)
                    current.Rollback();
                // throw; rethrows the original exception with its stack trace intact.
                throw;
            }
        }

        /// <summary>
        /// Инициализировать сущность по ID
        /// </summary>
        /// <param name="item">Сущность</param>
        /// <param name="id">ID</param>
        public void FillDocumentById(Transaction2 item, Guid id)
        {
            if(item == null)
                throw new ArgumentNullException(StringTable.CWo());
            // An unknown id makes FindFirstRow return null, so FillDocument then throws
            // ArgumentNullException with the StringTable.CWP() parameter name.
            AccountDataSet.LinkedRecordInfo account = this.FindFirstRow(id);
            this.FillDocument(item, account);
        }

        /// <summary>
        /// Инициализировать сущность
        /// </summary>
        /// <param name="item">Сущность</param>
        /// <param name="account">Запись БД</param>
        public void FillDocument(Transaction2 item, AccountDataSet.LinkedRecordInfo account)
        {
            if (item == null)
                throw new ArgumentNullException(StringTable.CWo());
            if (account == null)
                throw new ArgumentNullException(StringTable.CWP());
            // Source gets the same display name that FormatPartyName gives for matching, and
            // Destination gets the account key used as reference in stage-one searches.
            item.Id = account.Id;
            item.Source = FormatPartyName(account);
            item.Destination = account.AccountKey;
        }
    }
}
