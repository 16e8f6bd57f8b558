/*
 * Wraps one bank statement row while it is reviewed during import. The constructor copies the row
 * and resolves a payer display name once. Later calls use that copy to build message text, look up
 * contacts, categories and claim details through the importer, and recompute a row's status.
 * Candidate account transactions and claims are fetched lazily on first request and then cached.
 * Both lists are filtered against two sum dictionaries supplied by the caller, and this class also
 * writes new keys into them. Because the results are cached, changes to SelectedAction after the
 * first load do not re-filter them.
 */
using OBVEVO.Data;
using GARTARO.Data.CS.ImportBankStatement.Forms.CurClaimProps;
using GARTARO.Data.CS.ImportBankStatement.Model;
using App.Contacts;
using ClaimInfo = App.Contacts.ClaimInfo;
using App.DebtorContacts;
using BankStatementImport;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;

namespace AccountCreation
{
    internal class StatementOperation
    {
        /// <summary>
        /// Every database lookup in this class is delegated to this importer.
        /// </summary>
        private readonly BankStatementImporter _importer;

        private readonly Guid _procedureId;

        /// <summary>
        /// A separate BankStatementRow instance, filled by CopyFrom in the constructor; Operation
        /// returns this instance, not the row passed in.
        /// </summary>
        private readonly BankStatementRow _operation;

        private readonly BankAccountInfo _accountInfo;

        /// <summary>
        /// Stays null when the row's status is IncomeContactNotFound or OutcomeContactNotFound,
        /// because the constructor skips name resolution for those.
        /// </summary>
        private string _payerName;

        /// <summary>
        /// Null until LoadTransactionItems first runs; after that it is returned unchanged.
        /// </summary>
        private List<AccountTransaction> _transactions;

        /// <summary>
        /// Maps a transaction id to the sum already linked to it. The instance comes from the
        /// caller, and LoadTransactionItems adds zero entries to it, so other holders of the same
        /// dictionary see those keys.
        /// </summary>
        private Dictionary<Guid, decimal> _connectedOutcomeSums;

        private IList<ClaimInfo> _claims;

        /// <summary>
        /// Maps a claim id to the sum already linked to it. It is shared with the caller in the
        /// same way, and LoadMatchingClaims adds entries to it.
        /// </summary>
        private Dictionary<Guid, decimal> _connectedClaimSums;

        /// <summary>
        /// Holds only non-null results from GetClaimProps, keyed by claim id.
        /// </summary>
        private readonly Dictionary<Guid, ClaimDetails> _claimPropsCache;

        public BankStatementRow Operation
        {
            get { return _operation; }
        }

        public Guid ManProcId
        {
            get { return _procedureId; }
        }

        /// <summary>
        /// The constructor sets the payer name in one of three ways: from the document contact
        /// name, from a lookup by document INN when that name is empty, or from a lookup by
        /// ContactId when one is set.
        /// </summary>
        public StatementOperation(BankStatementImporter bo, BankStatementRow operation, BankAccountInfo accountInfo, Guid manprocId, Dictionary<Guid, decimal> connectedOutcomeSums, Dictionary<Guid, decimal> connectedClaimSums)
        {
            _importer = bo;
            _procedureId = manprocId;
            _accountInfo = accountInfo;
            _connectedOutcomeSums = connectedOutcomeSums;
            _connectedClaimSums = connectedClaimSums;
            _claimPropsCache = new Dictionary<Guid, ClaimDetails>();

            _operation = new BankStatementRow();
            BankStatementRow.CopyFrom(operation, _operation);

            // Rows whose contact was not found get no payer name, so _payerName stays null for
            // them.
            if (_operation.Status != JoinIssueKind.OutcomeContactNotFound &&
                _operation.Status != JoinIssueKind.IncomeContactNotFound)
            {
                if (_operation.ContactId == Guid.Empty)
                {
                    if (string.IsNullOrEmpty(_operation.ContactName))
                    {
                        _payerName = _importer.GetContactNameByInn(_operation.DocumentContactINN);
                    }
                    else
                    {
                        _payerName = _operation.ContactName;
                    }
                    // The early return stops the ContactId lookup below from running with
                    // Guid.Empty.
                    return;
                }

                _payerName = _importer.GetContactNameById(_operation.ContactId);
            }
        }

        /// <summary>
        /// Тип операции
        /// </summary>
        public string BuildOperationTitle()
        {
            return string.Format("Запись о денежной операции из банковской выписки по счету {0} {1}",
                _accountInfo.BankName, _accountInfo.PaymentAccount);
        }

        /// <summary>
        /// Категория дохода
        /// </summary>
        public IEnumerable<string> GetIncomeCodes()
        {
            return _importer.GetPayerNames("I").Distinct();
        }

        /// <summary>
        /// Категория расхода
        /// </summary>
        public IEnumerable<string> GetExpenseCodes()
        {
            return _importer.GetPayerNames("E").Distinct();
        }

        /// <summary>
        /// Подкатегория расхода
        /// </summary>
        public IEnumerable<string> GetDeductionCodes()
        {
            return _importer.GetPayerNames("D").Distinct();
        }

        /// <summary>
        /// Returns text only for the two contact-not-found statuses and the two duplicate statuses;
        /// every other status yields an empty string.
        /// </summary>
        public string BuildStatusMessage()
        {
            var result = new StringBuilder();

            if (_operation.Status == JoinIssueKind.IncomeContactNotFound)
            {
                result.Append("Контрагент не определен по ИНН, ");
                result.Append(" невозможно создать запись дохода с контрагентом, которого нет в базе.");
                result.AppendLine();
                result.AppendLine();
                result.Append("Внесите в базу обязательные данные о контрагенте - наименование и ИНН");
                result.Append(" и загрузите банковскую выписку повторно");

            }
            else if (_operation.Status == JoinIssueKind.DuplicateIncome)
            {
                var sum = FormatAmount(_operation.Sum);

                result.AppendFormat("Обнаружен ранее внесённый доход на {0} руб, плательщик {1}", sum, _payerName);
                result.AppendLine();
                result.AppendLine();
                result.AppendFormat("Платежное поручение №{0} от {1}", _operation.Number, _operation.DocDate.ToString("dd.MM.yyyy"));
                if (!string.IsNullOrEmpty(_operation.Category))
                {
                    result.AppendFormat(", за {0}", _operation.Category);
                }
            }
            else if (_operation.Status == JoinIssueKind.OutcomeContactNotFound)
            {
                result.Append("Контрагент не определен по ИНН, ");
                result.Append(" невозможно создать запись расхода с контрагентом, которого нет в базе.");
                result.AppendLine();
                result.AppendLine();
                result.Append("Внесите в базу обязательные данные о контрагенте - наименование и ИНН");
                result.Append(" и загрузите банковскую выписку повторно");
            }
            else if (_operation.Status == JoinIssueKind.DuplicateOutcome)
            {
                // The sum is negated for display, so an outgoing Sum of -1500 reads "1 500,00".
                var strSum = FormatAmount(_operation.Sum * decimal.MinusOne);
                result.AppendFormat("Обнаружен ранее внесённый расход на {0} руб, получатель {1},", strSum, _payerName);
                result.AppendLine();
                result.AppendLine();
                result.AppendFormat("Платежное поручение №{0} от {1}", _operation.Number, _operation.DocDate.ToString("dd.MM.yyyy"));
                if (!string.IsNullOrEmpty(_operation.Category))
                {
                    result.AppendFormat(", за {0}", _operation.Category);
                }
            }

            return result.ToString();
        }

        /// <summary>
        /// Turns the invariant "N2" output into space-grouped digits with a comma decimal:
        /// 1234567.5 gives "1,234,567.50" and then "1 234 567,50". The commas are replaced before
        /// the dot, so the two steps cannot collide.
        /// </summary>
        public string FormatAmount(decimal amount)
        {
            IFormatProvider culture = CultureInfo.InvariantCulture;
            return amount.ToString("N2", culture).Replace(",", " ").Replace(".", ",");
        }

        /// <summary>
        /// Candidates are fetched by document INN, operation sum, the date part of PaymentDate and
        /// the account id. Each one is then dropped if its unlinked remainder is too small for this
        /// operation.
        /// </summary>
        public IList<AccountTransaction> LoadTransactionItems()
        {
            if (_transactions == null)
            {
                var documentContactInn = _operation.DocumentContactINN;
                AccountDS accountTransactionDS =
                    _importer.GetAccountTransactionsForInn(documentContactInn, _operation.Sum, _operation.PaymentDate.Date, _accountInfo.AccountId);

                // The loop walks backwards, so removing a row does not shift rows that are still
                // to be visited.
                for (var i = accountTransactionDS.AccountTransaction.Count - 1; i >= 0; i--)
                {
                    AccountDS.AccountTransactionRow accountTransactionRow =
                        accountTransactionDS.AccountTransaction[i];

                    if (_connectedOutcomeSums.ContainsKey(accountTransactionRow.transaction_id))
                    {
                        // The transaction this row has already confirmed is kept even when its
                        // remainder is exhausted.
                        if (_operation.SelectedAction != OperationActions.Confirmed ||
                            _operation.ConnectedOutcomeId != accountTransactionRow.transaction_id)
                        {
                            // The remainder is the transaction amount minus the sum already
                            // linked. With an amount of 1000 and 700 linked, the remainder is 300;
                            // an operation of 500 removes the transaction, while one of 300 keeps
                            // it.
                            decimal linkedSum = accountTransactionRow.amount - _connectedOutcomeSums[accountTransactionRow.transaction_id];
                            if (_operation.Sum > linkedSum)
                            {
                                accountTransactionDS.AccountTransaction.RemoveAccountTransactionRow(accountTransactionRow);
                            }
                        }
                    }
                    else
                    {
                        // A first-seen transaction is registered with zero, so later instances
                        // sharing the dictionary treat it as known.
                        _connectedOutcomeSums.Add(accountTransactionRow.transaction_id, decimal.Zero);
                    }

                }

                // Commits the table's pending changes before the remaining rows are copied out.
                accountTransactionDS.AcceptChanges();

                List<AccountTransaction> transactions = new List<AccountTransaction>();
                foreach (AccountDS.AccountTransactionRow accountTransaction in accountTransactionDS.AccountTransaction)
                {
                    AccountTransaction transaction = new AccountTransaction();
                    transaction.AccountTransactionId = accountTransaction.transaction_id;
                    transaction.IsOutcomeOnProcedure = accountTransaction.is_outcome_on_procedure;
                    // Nullable columns are tested with their Is...Null methods, because typed
                    // DataSet accessors throw on DBNull. Columns that are null are left at the
                    // AccountTransaction defaults.
                    if (accountTransaction.Iscur_claim_idNull())
                    {
                        transaction.CurClaimId = null;
                    }
                    else
                    {
                        transaction.CurClaimId = accountTransaction.cur_claim_id;
                    }
                    if (!accountTransaction.IscategoryNull())
                    {
                        transaction.Category = accountTransaction.category;
                    }
                    if (!accountTransaction.IssubcategoryNull())
                    {
                        transaction.SubCategory = accountTransaction.subcategory;
                    }
                    if (!accountTransaction.IspayerNull())
                    {
                        transaction.Payer = accountTransaction.payer;
                    }
                    if (!accountTransaction.Ispayer_innNull())
                    {
                        transaction.PayerINN = accountTransaction.payer_inn;
                    }
                    if (!accountTransaction.IsnotesNull())
                    {
                        transaction.Notes = accountTransaction.notes;
                    }
                    if (!accountTransaction.Ispayment_dateNull())
                    {
                        transaction.PaymentDate = accountTransaction.payment_date;
                    }
                    if (!accountTransaction.Istransaction_dateNull())
                    {
                        transaction.DocDate = accountTransaction.transaction_date;
                    }
                    // The absolute value is stored, so outgoing amounts appear as positive sums.
                    transaction.Sum = Math.Abs(accountTransaction.amount);
                    transactions.Add(transaction);
                }
                _transactions = transactions;
            }
            return _transactions;
        }

        /// <summary>
        /// Uses the same filtering as LoadTransactionItems, applied to claims. They are fetched by
        /// document INN, operation sum and the full DocDate. The list the importer returns is
        /// modified in place.
        /// </summary>
        public IList<ClaimInfo> LoadMatchingClaims()
        {
            if (_claims == null)
            {
                IList<ClaimInfo> claims = _importer.GetClaimAccounts(_operation.DocumentContactINN, _operation.Sum, _operation.DocDate);

                for (var i = claims.Count - 1; i >= 0; i--)
                {
                    ClaimInfo claim = claims[i];
                    if (_connectedClaimSums.ContainsKey(claim.ClaimId))
                    {
                        // The claim already chosen for a CreateCurClaimPayment action is exempt
                        // from the remainder check.
                        if (_operation.SelectedAction != OperationActions.CreateCurClaimPayment ||
                            _operation.CurClaimId != claim.ClaimId)
                        {
                            // The remainder is the claim sum minus the sum already linked. A claim
                            // of 2000 with 1800 linked has 200 left, so it is removed for an
                            // operation of 250.
                            decimal linkedSum = claim.Sum - _connectedClaimSums[claim.ClaimId];
                            if (_operation.Sum > linkedSum)
                            {
                                claims.RemoveAt(i);
                            }
                        }
                    }
                    else
                    {
                        _connectedClaimSums.Add(claim.ClaimId, decimal.Zero);
                    }
                }
                _claims = claims;
            }

            return _claims;
        }

        /// <summary>
        /// Имя контрагента из документа
        /// </summary>
        public string GetPayerName()
        {
            // Returns null for rows whose status marked the contact as not found.
            return _payerName;
        }

        public string ResolveContactName(ContactDS.ContactRow contact)
        {
            return _importer.GetContactDisplayName(contact);
        }

        public ContactDS.ContactRow FindContact(Guid contactId)
        {
            return _importer.GetContactRowById(contactId);
        }

        /// <summary>
        /// Описание типа для документа
        /// </summary>
        public string BuildDocumentTitle(string documentType, DateTime documentDate, string documentNumber,
            string alternativeText, string number)
        {
            var result = new StringBuilder();
            result.Append(documentType ?? "Тип документа");

            if (documentDate != DateTime.MinValue)
            {
                result.AppendFormat(" от {0}", documentDate.ToString("dd.MM.yyyy"));
            }

            if (!string.IsNullOrEmpty(documentNumber))
            {
                result.AppendFormat(" №{0}", documentNumber);
            }

            if (!string.IsNullOrEmpty(number))
            {
                result.AppendFormat(", {0}", number);
            }
            else if (!string.IsNullOrEmpty(alternativeText))
            {
                result.AppendFormat(", {0}", alternativeText);
            }

            return result.ToString();
        }

        public bool CanEditProcess()
        {
            return _importer.IsOrganization(_procedureId);
        }

        /// <summary>
        /// Fetches claim details once per id and then serves them from the cache. A null result is
        /// returned without being cached, so a later call queries the importer again.
        /// </summary>
        public ClaimDetails GetClaimProps(Guid extCurClaimId)
        {
            if (!_claimPropsCache.ContainsKey(extCurClaimId))
            {
                var curClaimData = _importer.GetClaimProps(extCurClaimId);
                if (curClaimData == null)
                {
                    return null;
                }

                _claimPropsCache.Add(extCurClaimId, curClaimData);
            }

            return _claimPropsCache[extCurClaimId];
        }

        /// <summary>
        /// Acts on the row passed in, not on the wrapped copy. Duplicate statuses are preserved;
        /// any other status is recomputed from the row's direction, links and contact.
        /// </summary>
        public void ApplyStatus(BankStatementRow statementRow)
        {
            if (statementRow.Status == JoinIssueKind.DuplicateOutcome ||
                statementRow.Status == JoinIssueKind.DuplicateIncome)
            {
                return;
            }

            if (statementRow.IsIncome)
            {
                if (statementRow.ContactId != Guid.Empty)
                {
                    statementRow.Status = JoinIssueKind.IncomeWithoutCategory;
                }
                else
                {
                    statementRow.Status = JoinIssueKind.IncomeContactNotFound;
                }
            }
            else
            {
                // Outcome checks run in priority order: a confirmed outcome link first, then a
                // claim payment, then whether a contact is set. The last branch is always taken
                // when reached, because ContactId must be empty by then.
                if (statementRow.ConnectedOutcomeId != Guid.Empty &&
                    statementRow.SelectedAction == OperationActions.Confirmed)
                {
                    statementRow.Status = JoinIssueKind.OneOutcomeJoin;
                }
                else if (statementRow.CurClaimId != Guid.Empty &&
                    statementRow.SelectedAction == OperationActions.CreateCurClaimPayment)
                {
                    statementRow.Status = JoinIssueKind.OneCurClaimJoin;
                }
                else if (statementRow.ContactId != Guid.Empty)
                {
                    statementRow.Status = JoinIssueKind.OutcomeWithoutType;
                }
                else if (statementRow.ContactId == Guid.Empty)
                {
                    statementRow.Status = JoinIssueKind.OutcomeContactNotFound;
                }
            }
        }

        public void AssignContact(BankStatementRow statementRow, Guid selectedContactId)
        {
            _importer.FillEntryContactById(statementRow, selectedContactId);
        }

        /// <summary>
        /// Status is left unchanged here; ApplyStatus recomputes it from the cleared ContactId.
        /// </summary>
        public void ClearContact(BankStatementRow statementRow)
        {
            statementRow.ContactId = Guid.Empty;
            statementRow.ContactName = String.Empty;
            statementRow.ContactINN = String.Empty;
        }
    }
}
