/*
 * Reads a bank statement from a file path or from text and matches its account number against the
 * debtor's accounts for one procedure. For a matched account it classifies each statement
 * operation by how it should be recorded. The constructor loads the debtor accounts once. Each
 * LoadStatement call parses the rows, creates fresh per-load sum dictionaries and runs
 * DetermineOperationActions. That method calls DetermineOperationAction row by row to find or
 * create the counterparty, spot already recorded transactions, and link outgoing payments to one
 * unconfirmed expense or current claim. ResetOperations clears per-row choices, and
 * GetStatementSummary counts rows by status and chosen action into a one-line summary.
 */
namespace App.DataExchange
{
    using App.Contacts;
    using ClaimInfo = App.Contacts.ClaimInfo;
    using OBVEVO.Data;
    using GARTARO.Data.CS.ImportBankStatement.Model;
    using GARTARO.Domain;
    using App.DebtorContacts;
    using AccountActions;
    using BuildingData;
    using OBVEVO.Common;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.IO;
    using System.Linq;
    using System.Text;
    using System.Text.RegularExpressions;

    /// <summary>
    /// Keeps the loaded statement as mutable state. Each load first replaces it with an empty
    /// statement. Parsed rows are installed only after a load that finds the account and is not
    /// cancelled.
    /// </summary>
    internal class BankStatementImporter
    {
        /// <summary>
        /// All database lookups and saves go through this object: contacts, transactions, claims,
        /// accounts and debtor accounts.
        /// </summary>
        private global::BankStatementImport.BankStatementImporter dataImporter;
        /// <summary>
        /// Procedure id passed to the constructor; it scopes both the debtor-account query and the
        /// accounting-account query.
        /// </summary>
        private Guid managerProcedureId;
        /// <summary>
        /// Never null: the constructor and every load assign a statement, at least an empty one
        /// with an empty account number.
        /// </summary>
        private BankStatement statement;
        /// <summary>
        /// Contact type id written to contacts created from a 12-digit INN.
        /// </summary>
        private Guid personTypeId = new Guid("{00000001-0000-0000-0000-000000000000}");
        /// <summary>
        /// Contact type id written to contacts created from a 10-digit INN.
        /// </summary>
        private Guid organizationTypeId = new Guid("{00000003-0000-0000-0000-000000000000}");
        /// <summary>
        /// Keyed by expense transaction id; the value is the total of statement amounts already
        /// linked to that expense during the current load.
        /// </summary>
        private Dictionary<Guid, decimal> selectedConnectOutcomeSums = new Dictionary<Guid, decimal>();
        /// <summary>
        /// Keyed by claim id; the value is the total of statement amounts already assigned to that
        /// claim during the current load.
        /// </summary>
        private Dictionary<Guid, decimal> selectedConnectClaimSums = new Dictionary<Guid, decimal>();
        /// <summary>
        /// Filled once by LoadDebtorAccounts in the constructor and searched by account number on
        /// every load.
        /// </summary>
        private IEnumerable<BankAccountInfo> debtorAccounts;

        private System.ComponentModel.BackgroundWorker backgroundWorker;
        private GARTARO.Data.CS.ImportBankStatement.Model.IBankStatementBridge bridge;

        /// <summary>
        /// Загрузка фоновых данных
        /// </summary>
        public event EventHandler<EventArgs> BankStatementInfoLoaded = delegate { };

        /// <summary>
        /// Ошибка загрузки фоновых данных
        /// </summary>
        public event EventHandler<ErrorEventArgs> BankStatementLoadFailed = delegate { };

        /// <summary>
        /// Список операций из выписки
        /// </summary>
        public List<BankStatementRow> OperationsList
        {
            // Returns the list of the current statement. A new load installs a new list, so a
            // reference taken earlier keeps the old rows.
            get { return
                
                this.statement.OperationList; }
        }

        /// <summary>
        ///  Номер расчетного счета
        /// </summary>
        public string AccountNumber
        {
            // Empty until a load reads an account number. The number is kept even when it matches
            // no debtor account.
            get { return this.statement.AccountNumber; }
        }

        /// <summary>
        ///  Расчетные счета должника
        /// </summary>
        public IEnumerable<BankAccountInfo> DebtorAccounts
        {
            // One entry per debtor account row returned for the procedure, including accounts
            // whose purpose maps to no accounting account.
            get { return this.debtorAccounts; }
        }

        /// <summary>
        /// Коллекция с идентификаторами операций, которые были использованы для связи с выбранными расходами и их суммами
        /// </summary>
        public Dictionary<Guid, decimal> SelectedConnectOutcomeSums
        {
            // These dictionaries are replaced with new ones on every load that matches an account,
            // so a reference obtained earlier goes stale.
            get { return this.selectedConnectOutcomeSums; }
            // Assigning here changes the dictionary that later row matching reads and updates,
            // because loads pass this property to DetermineOperationActions.
            set { this.selectedConnectOutcomeSums = value; }
        }

        /// <summary>
        /// Коллекция с идентификаторами операций, которые были использованы для связи с выбранными требованиями и их суммами
        /// </summary>
        public Dictionary<Guid, decimal> SelectedConnectClaimSums
        {
            // Holds the claim totals built by the last load that matched an account.
            get { return this.selectedConnectClaimSums; }
            // Replacing the dictionary changes which claim remainders later matching sees.
            set { this.selectedConnectClaimSums = value; }
        }


        /// <summary>
        /// Конструктор загрузчика банковской выписки
        /// </summary>
        /// <param name="bridge"></param>
        public BankStatementImporter(global::BankStatementImport.BankStatementImporter bo, Guid manprocId, GARTARO.Data.CS.ImportBankStatement.Model.IBankStatementBridge bridge)
        {
            // The data importer and the procedure id must be assigned before LoadDebtorAccounts
            // runs below, since that method queries through both.
            this.dataImporter = bo;
            // Starts with an empty statement so OperationsList and AccountNumber can be read
            // before any load.
            this.statement = new BankStatement
            {
                AccountNumber = string.Empty,
                OperationList = new List<BankStatementRow>()
            };
            this.managerProcedureId = manprocId;
            this.bridge = bridge;
            // Debtor accounts are loaded eagerly, so each importer instance reflects the accounts
            // as they were when it was constructed.
            this.LoadDebtorAccounts();
        }

        /// <summary>
        /// Загрузка выписки из файла для формирования отчета
        /// </summary>
        /// <param name="file">путь к файлу с банковской выпиской</param>
        internal void LoadStatementFromFile(string file, Action<string> progress = null, Func<bool> isCancelled = null)
        {
            // Cleared first, so an exception, an unmatched account or a cancellation never leaves
            // the previous statement's rows visible.
            this.statement = new BankStatement
            {
                AccountNumber = string.Empty,
                OperationList = new List<BankStatementRow>()
            };

            // загружаем выписку
            if (progress != null)
            {
                progress("Загрузка расчётного счёта из банковской выписки..");
            }
            // One parser instance reads the account number and later the entries from the same
            // file.
            BankStatementParser fileManager = new BankStatementParser();
            // Only the account number is read at this point; entries are parsed only after the
            // account is found among the debtor's accounts.
            string accountNumber = fileManager.ReadAccountNumberFromFile(file);
            if (progress != null)
            {
                progress("..расчётный счёт загружен.");
            }
            if (progress != null)
            {
                progress("Поиск загруженного расчётного счёта в текущей процедуре LORDATEC..");
            }
            BankAccountInfo debtorAccount = null;
            if (this.debtorAccounts != null)
            {
                // Exact string comparison with each account's PaymentAccount; the first match wins
                // if several accounts share a number.
                debtorAccount = this.debtorAccounts.FirstOrDefault<BankAccountInfo>(account => account.PaymentAccount == accountNumber);
            }
            // An unmatched account short-circuits the load. Entries are never parsed and the
            // statement reports the read number with an empty operation list.
            if (debtorAccount == null)
            {
                if (progress != null)
                {
                    progress("..расчётный счёт из банковской выписки не найден в LORDATEC.");
                }
                this.statement.AccountNumber = accountNumber;
            }
            else
            {
                if (progress != null)
                {
                    progress("..расчётный счёт из банковской выписки найден в LORDATEC.");
                }
                if (progress != null)
                {
                    progress("Загрузка денежных операций из банковской выписки..");
                }
                // Entries are parsed with the account number already read, which the parser
                // receives alongside the file.
                List<BankStatementRow> operations = fileManager.ParseEntriesFromFile(file, accountNumber);

                // определяем действия по учёту операций
                if (progress != null)
                {
                    progress("Определение действий по учёту записей денежных операции в базе данных LORDATEC..");
                }
                if (progress != null)
                {
                    progress(string.Format("Всего денежных операций в банковской выписке: {0}.", operations.Count));
                }
                // Fresh dictionaries per load stop amounts linked during a previous statement from
                // shrinking the remainders seen now.
                this.SelectedConnectClaimSums = new Dictionary<Guid, decimal>();
                this.SelectedConnectOutcomeSums = new Dictionary<Guid, decimal>();

                // AccountId comes from LoadDebtorAccounts, which maps the debtor account's purpose
                // to an accounting account of the procedure.
                this.DetermineOperationActions(debtorAccount.AccountId, operations, this.SelectedConnectOutcomeSums, this.SelectedConnectClaimSums, progress, isCancelled);
                // Cancellation is checked again after classification. If cancelled, the parsed
                // rows are dropped and the statement stays empty.
                if ((isCancelled == null) || !isCancelled())
                {
                    if (progress != null)
                    {
                        progress("..определение действий по учёту записи денежных операции в базе данных LORDATEC успешно завершено.");
                    }
                    // The parsed rows, with Status and any linked data filled in, become visible
                    // only here.
                    this.statement = new BankStatement
                    {
                        AccountNumber = accountNumber,
                        OperationList = operations
                    };
                }
            }
        }

        /// <summary>
        /// Загрузка выписки из текстового содержимого для формирования отчета
        /// </summary>
        /// <param name="content">содержимое банковской выписки</param>
        internal void LoadStatementFromContent(string content, Action<string> progress = null, Func<bool> isCancelled = null)
        {
            // Same flow as LoadStatementFromFile, except that the account number and the entries
            // are read from the given text instead of a path.
            this.statement = new BankStatement
            {
                AccountNumber = string.Empty,
                OperationList = new List<BankStatementRow>()
            };

            // загружаем выписку
            if (progress != null)
            {
                progress("Загрузка расчётного счёта из банковской выписки..");
            }
            BankStatementParser fileManager = new BankStatementParser();
            // The account number is taken from the text before any entries are parsed.
            string accountNumber = fileManager.ReadAccountNumberFromText(content);
            if (progress != null)
            {
                progress("..расчётный счёт загружен.");
            }
            if (progress != null)
            {
                progress("Поиск загруженного расчётного счёта в текущей процедуре LORDATEC..");
            }
            BankAccountInfo debtorAccount = null;
            if (this.debtorAccounts != null)
            {
                // Matched against debtor accounts exactly as in the file-based load.
                debtorAccount = this.debtorAccounts.FirstOrDefault<BankAccountInfo>(account => account.PaymentAccount == accountNumber);
            }
            if (debtorAccount == null)
            {
                if (progress != null)
                {
                    progress("..расчётный счёт из банковской выписки не найден в LORDATEC.");
                }
                // Unmatched account: only the number is recorded and no entries are parsed.
                this.statement.AccountNumber = accountNumber;
            }
            else
            {
                if (progress != null)
                {
                    progress("..расчётный счёт из банковской выписки найден в LORDATEC.");
                }
                if (progress != null)
                {
                    progress("Загрузка денежных операций из банковской выписки..");
                }
                // Entries are parsed from the same text, together with the account number read
                // above.
                List<BankStatementRow> operations = fileManager.ParseEntriesFromText(content, accountNumber);

                // определяем действия по учёту операций
                if (progress != null)
                {
                    progress("Определение действий по учёту записей денежных операции в базе данных LORDATEC..");
                }
                if (progress != null)
                {
                    progress(string.Format("Всего денежных операций в банковской выписке: {0}.", operations.Count));
                }
                // Per-load dictionaries are reset here too, before classification starts.
                this.SelectedConnectClaimSums = new Dictionary<Guid, decimal>();
                this.SelectedConnectOutcomeSums = new Dictionary<Guid, decimal>();

                this.DetermineOperationActions(debtorAccount.AccountId, operations, this.SelectedConnectOutcomeSums, this.SelectedConnectClaimSums, progress, isCancelled);
                // A cancelled run discards the classified rows and leaves the empty statement in
                // place.
                if ((isCancelled == null) || !isCancelled())
                {
                    if (progress != null)
                    {
                        progress("..определение действий по учёту записи денежных операции в базе данных LORDATEC успешно завершено.");
                    }
                    this.statement = new BankStatement
                    {
                        AccountNumber = accountNumber,
                        OperationList = operations
                    };
                }
            }
        }



        /// <summary>
        /// Первоначальное определение действий по учёту денежных операций из банковской выписки в базе данных LORDATEC
        /// </summary>
        private void DetermineOperationActions(Guid accountId, List<BankStatementRow> operations, Dictionary<Guid, decimal> outcomeSums, Dictionary<Guid, decimal> claimSums, Action<string> progress, Func<bool> isCancelled)
        {
            // One-based ordinal shown in progress messages; it advances once per processed row.
            int num = 1;

            Action<string> callback = null;
            if (progress != null)
            {
                // Messages from the per-row method get a two-space indent. When progress is null
                // the callback stays null, so the per-row method writes nothing.
                callback = message => progress("  " + message);
            }
            foreach (BankStatementRow operation in operations)
            {
                // Cancellation is checked before each row. Returning early leaves later rows
                // unclassified, and the caller then discards the whole list.
                if ((isCancelled != null) && isCancelled())
                {
                    return;
                }
                string moveSort = operation.IsIncome ? "дохода" : "расхода";
                if (progress != null)
                {
                    progress(string.Format("{0}) Определение действий по учёту {1} №{2}..", num, moveSort, operation.Number));
                }
                // The two dictionaries are shared across rows, so a row's result depends on links
                // already made by earlier rows of the same statement.
                operation.Status = this.DetermineOperationAction(operation, accountId, outcomeSums, claimSums, callback);
                if (progress != null)
                {
                    progress("..определение действий по учёту " + moveSort + " №" + operation.Number + " завершено.");
                }
                num++;
            }
        }

        /// <summary>
        /// Определение действий по учёту денежной операции из банковской выписки, записывает в контекст объекта статус операции
        /// </summary>
        /// <param name="operation">денежная операция</param>
        /// <param name="accountId">Идентификатор счёта учёта</param>
        /// <param name="outcomeSums">Суммы расходов, на которые уже подтверждение</param>
        /// <param name="claimSums">Суммы требований, на которые уже подтверждение</param>
        /// <param name="progress">Делегат для вывода сообщений о ходе выполнения операции</param>
        /// <returns></returns>
        private JoinIssueKind DetermineOperationAction(BankStatementRow operation, Guid accountId, Dictionary<Guid, decimal> outcomeSums, Dictionary<Guid, decimal> claimSums, Action<string> progress)
        {
            // True for an outgoing payment (expense) and false for an income; it selects the
            // outcome or income variant of each returned status.
            bool flag = !operation.IsIncome;
            string documentContactINN = operation.DocumentContactINN;
            string number = operation.Number;
            decimal sum = operation.Sum;
            DateTime paymentDate = operation.PaymentDate;

            if (progress != null)
            {
                progress("Поиск контрагентов по ИНН '" + documentContactINN + "'..");
            }
            // Every later step works on this contact set. A contact created further down is merged
            // into it, so the contact-based checks cover it as well.
            ContactDS ds = this.dataImporter.GetContactsByInn(documentContactINN);

            AccountDS adsDouble;
            IList<ClaimInfo> list;
            ContactDS ct;
            AccountDS adsDP;
            AccountDS.AccountTransactionRow row;
                

            // Если контрагенты есть с таким ИНН
            if (ds.Contact.Count > 0)
            {
                // With known contacts, the INN-only duplicate check and contact creation are
                // skipped, and control goes straight to the contact-based checks.
                if (progress != null)
                {
                    progress(string.Format("..найдено контрагентов по ИНН '{0}': {1}.", documentContactINN, ds.Contact.Count));
                }
            }
            // Если контрагентов с таким ИНН нет
            else
            {
                if (progress != null)
                {
                    progress("..контрагенты с ИНН '" + documentContactINN + "' не найдены в базе данных LORDATEC.");
                }
                // Если ИНН контрагента указан
                if (!string.IsNullOrEmpty(operation.DocumentContactINN))
                {
                    if (progress != null)
                    {
                        progress("Поиск ранее созданных денежных операций с такой же датой документа, суммой и ИНН контрагента..");
                    }
                    // Duplicate search by sum, payment date, number, account and INN. It runs
                    // before a contact is created, so an already recorded row returns here without
                    // creating anything.
                    adsDP = this.dataImporter.GetAccountTransactionsByInn(
                        sum,
                        paymentDate,
                        number,
                        accountId,
                        operation.DocumentContactINN);

                    
                    // Если такая запись ЕСТЬ в базе данных
                    if (adsDP.AccountTransaction.Count > 0)
                    {
                        if (progress != null)
                        {
                            progress("..найдены записи денежных операций с теми же данными.");
                        }
                        // The first existing transaction supplies the category, subcategory and
                        // claim shown for the row; the row itself needs no further action.
                        row = adsDP.AccountTransaction[0];
                        operation.Category = row.category;
                        operation.SubCategory = row.subcategory;
                        if (!row.Iscur_claim_idNull())
                        {
                            operation.CurClaimId = row.cur_claim_id;
                        }
                        if (progress != null)
                        {
                            progress("Денежная операция помечена как ранее созданная и не требует изменений.");
                        }
                        // Возвращаем признак, что такая запись уже создавалась
                        return (flag ? JoinIssueKind.DuplicateOutcome : JoinIssueKind.DuplicateIncome);
                    }

                    if (progress != null)
                    {
                        progress("..денежные операции с такими данными ранее не создавались.");
                    }
                }

                // Предлагаем создать контрагента
                if (progress != null)
                {
                    progress("Создание контрагента с '" + documentContactINN + "' на основе информации из банковской выписки..");
                }
                // Returns null when the INN is missing, is not 10 or 12 characters long, or has no
                // counterparty name; otherwise the new contact is already saved.
                ct = this.CreateContactFromEntry(operation);
                if (ct != null)
                {
                    // Merging places the new contact row into ds, so ds.Contact[0] below refers to
                    // it when no contact existed before.
                    ds.Merge(ct, false, MissingSchemaAction.Ignore);
                    if (progress != null)
                    {
                        progress("..контрагент с ИНН '" + documentContactINN + "' создан по данным из выписки.");
                    }
                }
                else if (progress != null)
                {
                    progress("..контрагента с ИНН '" + documentContactINN + "' не удалось создать из-за недостатка информации о контрагенте в банковской выписке.");
                }
                // если контрагентов нет, записываем соответствующую его роли ошибку
                if (ds.Contact.Count == 0)
                {
                    // Reached only when no contact exists and none could be created. No duplicate
                    // or link search is attempted.
                    return (flag ? JoinIssueKind.OutcomeContactNotFound : JoinIssueKind.IncomeContactNotFound);
                }
            }

            // Если контрагент найден
            if (progress != null)
            {
                progress("Связываем контрагента с записью денежной операции из банковской выписки.");
            }
            // When several contacts share the INN, the first row is the one attached to the
            // operation.
            this.dataImporter.FillEntryContact(operation, ds.Contact[0]);

            if (progress != null)
            {
                progress("Поиск ранее созданных денежных операций с такой же датой документа, суммой и контрагентом..");
            }
            // Duplicate search by sum, date, number and account across every contact in ds, not
            // only the one attached above.
            adsDouble = this.dataImporter.GetAccountTransactionsForContacts(
                    sum,
                    paymentDate,
                    number,
                    accountId,
                    ds);   
            // Если такая запись ЕСТЬ в базе данных
            if (adsDouble.AccountTransaction.Count > 0)
            {
                if (progress != null)
                {
                    progress("..найдены записи денежных операций с теми же данными.");
                }
                // As in the INN branch, the first existing transaction provides the category data
                // and the row is marked as a duplicate.
                AccountDS.AccountTransactionRow transactionRow = adsDouble.AccountTransaction[0];
                operation.Category = transactionRow.category;
                operation.SubCategory = transactionRow.subcategory;
                if (!transactionRow.Iscur_claim_idNull())
                {
                    operation.CurClaimId = transactionRow.cur_claim_id;
                }
                if (progress != null)
                {
                    progress("Денежная операция помечена как ранее созданная и не требует изменений.");
                }
                // Возвращаем признак, что такая запись уже создавалась
                return (flag ? JoinIssueKind.DuplicateOutcome : JoinIssueKind.DuplicateIncome);
            }
            if (progress != null)
            {
                progress("..денежные операции с такими данными ранее не создавались.");
            }
            // Обработка входящей операции
            if (!flag)
            {
                // Предлагаем зачислить входящую операцию
                if (progress != null)
                {
                    progress("Денежная операция помечена как доход, который будет добавлен во время учёта операций из банковской выписки.");
                }
                // An income without a duplicate is never linked to an expense or claim; it is
                // always proposed as a new operation.
                operation.SelectedAction = OperationActions.AddNewOperation;
                return JoinIssueKind.IncomeWithoutCategory;
            }
            // Обработка исходящей операции
            if (progress != null)
            {
                progress("Поиск неподтверждённых расходов с такими же ИНН и суммой, как в текущей денежной операции..");
            }
            // Пытаемся найти все неподтверждённые расходы, подходящие по ИНН, сумме и дате
            global::BankStatementImport.BankStatementImporter importer = this.dataImporter;
            ContactDS contacts = ds;
            decimal amount = sum;
            DateTime paymentDateTime = operation.PaymentDate;
            // Candidate unconfirmed expenses for any contact in ds with this amount. Only the date
            // part of the payment date is passed.
            adsDouble = importer.GetAccountTransactionsForContactSet(contacts, amount, paymentDateTime.Date, accountId);            
            // Ищем среди них те, которые не были использованы для связи с другими
            for (int i1 = adsDouble.AccountTransaction.Count - 1; i1 >= 0; i1--)
            {
                // The loop runs from the last index down, so removing a row does not shift the
                // rows still to be visited.
                row = adsDouble.AccountTransaction[i1];
                if (outcomeSums.ContainsKey(row.transaction_id))
                {
                    // Example: an expense of 1000 already has 700 linked by earlier rows, so the
                    // remainder is 300. A current sum of 400 exceeds it and the candidate is
                    // dropped.
                    decimal remainder = row.amount - outcomeSums[row.transaction_id];
                    if (sum > remainder)
                    {
                        adsDouble.AccountTransaction.RemoveAccountTransactionRow(row);
                    }
                }
                else
                {
                    // The first time an expense is seen, it is registered with zero linked so that
                    // a later link can add to its total.
                    outcomeSums.Add(row.transaction_id, decimal.Zero);
                }
            }
            // Commits the dataset's pending row state after filtering, so the Count checks below
            // see only the kept candidates.
            adsDouble.AcceptChanges();
            // Если подходящих несвязанных расходов несколько
            if (adsDouble.AccountTransaction.Count > 1)
            {
                if (progress != null)
                {
                    progress("..найдено несколько неподтверждённых расходов, один из которых можно связать с текущей денежной операцией.");
                }
                // With several candidates nothing is linked and SelectedAction is left unchanged.
                // Their zero entries stay in the dictionary.
                return JoinIssueKind.ManyOutcomesJoin;
            }

            // Если подходящих несвязанных расходов только один, то связываем его с текущей денежной операцией
            if (adsDouble.AccountTransaction.Count == 1)
            {
                if (progress != null)
                {
                    progress("..найден неподтверждённый расход, для связи с текущей денежной операцией.");
                }
                // A single candidate is linked automatically: its category, notes and procedure
                // flag are copied onto the row, and the action becomes Confirmed.
                AccountDS.AccountTransactionRow row2 = adsDouble.AccountTransaction[0];
                operation.Category = row2.category;
                operation.SubCategory = row2.subcategory;
                operation.ConnectedOutcomeId = row2.transaction_id;
                // Keeps the expense's full recorded amount, not its remainder, so the row can be
                // compared with the amount stored in the database.
                operation.ConnectedSumInDB = new decimal?(row2.amount);
                operation.IsOutcomeOnProcedure = row2.is_outcome_on_procedure;
                operation.Notes = row2.notes;
                operation.SelectedAction = OperationActions.Confirmed;
                if (!row2.Iscur_claim_idNull())
                {
                    operation.CurClaimId = row2.cur_claim_id;
                }
                // Example: linking 400 to an expense of 1000 with a total of 0 raises the total to
                // 400. A later row of 700 then sees a remainder of 600 and drops that expense.
                outcomeSums[row2.transaction_id] += operation.Sum;
                return JoinIssueKind.OneOutcomeJoin;
            }
            // еще раз пытаемся найти текущие требования
            if (progress != null)
            {
                progress("Поиск текущих требований для связи с текущей денежной операцией..");
            }
            // Fallback for outgoing payments with no expense match: current claims are searched by
            // INN, sum and the document date rather than the payment date.
            list = this.dataImporter.GetClaimAccounts(documentContactINN, sum, operation.DocDate);
            // Same reverse filtering as for expenses. A claim is dropped when the current sum
            // exceeds its amount minus what earlier rows assigned to it.
            for (int i2 = list.Count - 1; i2 >= 0; i2--)
            {
                ClaimInfo claim = list[i2];
                if (claimSums.ContainsKey(claim.ClaimId))
                {
                    decimal claimRemainder = claim.Sum - claimSums[claim.ClaimId];
                    if (sum > claimRemainder)
                    {
                        list.RemoveAt(i2);
                    }
                }
                else
                {
                    claimSums.Add(claim.ClaimId, decimal.Zero);
                }                 
            }
            if (list.Count > 1)
            {
                if (progress != null)
                {
                    progress("..найдено несколько текущих требований, одно из которых можно выбрать для связи с текущей денежной операцией.");
                }
                // Several possible claims leave the choice open; the row gets no claim and no
                // action.
                return JoinIssueKind.ManyCurClaimsJoin;
            }
            if (list.Count == 1)
            {
                if (progress != null)
                {
                    progress("..найдено текущее требование, для связи с текущей денежной операцией.");
                }
                ClaimInfo foundClaim = list[0];
                operation.Category = foundClaim.Commitment;
                operation.SubCategory = foundClaim.ClaimReason;
                // The expense link is cleared because this row pays a claim, not a recorded
                // expense; the claim's commitment and reason serve as category and subcategory.
                operation.ConnectedOutcomeId = Guid.Empty;
                operation.CurClaimId = foundClaim.ClaimId;
                operation.ConnectedSumInDB = new decimal?(foundClaim.Sum);
                operation.IsOutcomeOnProcedure = false;
                operation.Notes = "";
                operation.SelectedAction = OperationActions.CreateCurClaimPayment;
                // Adds the row's sum to the claim's total, so later rows see a smaller remainder
                // for that claim.
                claimSums[foundClaim.ClaimId] += operation.Sum;
                return JoinIssueKind.OneCurClaimJoin;
            }
            if (progress != null)
            {
                progress("..текущих требований для связи с текущей денежной операцией не было найдено.");
            }
            // Outgoing payment with no duplicate, no expense and no claim: it will be added as a
            // new expense without a type.
            operation.SelectedAction = OperationActions.AddNewOperation;
            if (progress != null)
            {
                progress("Денежная операция помечена как расход, который будет добавлен во время учёта операций из банковской выписки.");
            }
            return JoinIssueKind.OutcomeWithoutType;
        }

        /// <summary>
        /// Создание контрагента по данным из банковской выписки
        /// </summary>        
        /// <param name="operation">денежная операция</param>
        /// <returns>данные по новому контрагенту</returns>
        private ContactDS CreateContactFromEntry(BankStatementRow operation)
        {
            // Если ИНН не указан
            if (string.IsNullOrEmpty(operation.DocumentContactINN))
            {
                // Without an INN no contact is created, and the caller reports that the contact
                // was not found.
                return null;
            }
            // Если ИНН не имеет длину ни 10, ни 12 цифр
            if ((operation.DocumentContactINN.Length != 10) && (operation.DocumentContactINN.Length != 12))
            {
                // Only 10-character (organization) and 12-character (person) INN lengths are
                // accepted; any other length blocks creation.
                return null;
            }
            // Если не указано наименование контрагента
            if (string.IsNullOrEmpty(operation.DocumentContactName))
            {
                // A name is required, because it fills the contact's surname or is split into name
                // parts.
                return null;
            }

            // Создаём и заполняем контакт
            ContactDS ds = new ContactDS();
            // The new contact gets a fresh id; the INN and type set below decide how the name is
            // stored.
            ContactDS.ContactRow row = ds.Contact.NewContactRow();
            row.contact_id = Guid.NewGuid();
            row.inn = operation.DocumentContactINN;
            if (operation.DocumentContactINN.Length == 10)
            {
                // For a 10-character INN the whole counterparty name goes into lastname and sex is
                // fixed to false.
                row.type_id = this.organizationTypeId;
                row.lastname = operation.DocumentContactName;
                row.sex = false;
            }
            else if (operation.DocumentContactINN.Length == 12)
            {
                row.type_id = this.personTypeId;
                // For a 12-character INN the name is split into surname, first name and patronymic
                // before the gender is guessed.
                this.SplitFullName(operation.DocumentContactName, row);
                if (!string.IsNullOrEmpty(row.middlename))
                {
                    // A patronymic, when present, decides the gender.
                    row.sex = StringUtils.GetGenderByMiddleName(row.middlename);
                }
                else
                {
                    // Without a patronymic, sex defaults to false and is changed only when the
                    // surname check succeeds.
                    row.sex = false;
                    bool flag = false;
                    bool ignoreGender = false;
                    if (StringUtils.CheckGenderByLastName(row.lastname, ref flag, ref ignoreGender))
                    {
                        row.sex = flag;
                    }
                }
            }
            // The KPP is set only when the statement row carries one; otherwise the column is left
            // as the new row has it.
            if (!string.IsNullOrEmpty(operation.KPP))
            {
                row.kpp = operation.KPP;
            }

            ds.Contact.AddContactRow(row);
            // The contact is saved immediately during classification, so it stays in the database
            // even if the load is cancelled afterwards.
            this.dataImporter.SaveContacts(ds, null);
            return ds;
        }

        /// <summary>
        /// Разбор ФИО на фамилию, имя и отчество
        /// </summary>
        public void SplitFullName(string fullName, ContactDS.ContactRow contact)
        {
            // A null name throws instead of producing empty name parts.
            if (fullName == null)
            {
                throw new ArgumentNullException("fullName");
            }

            // Trims the name and collapses runs of whitespace to one space, so the patterns below
            // can rely on single separators.
            string input = Regex.Replace(fullName.Trim(), @"\s+", " ");
            // A leading sole-proprietor prefix is removed so it is not taken as the surname.
            if (input.StartsWith("ИП "))
            {
                input = input.Replace("ИП ", "");
            }

            // Matches a Cyrillic surname followed by two single-letter initials, separated by a
            // dot or space and optionally ending in dots. Each initial becomes the first name or
            // patronymic as a single letter.
            string pattern = @"^([а-яёА-ЯЁ]+)\s+([а-яёА-ЯЁ])[\.\s]([а-яёА-ЯЁ])\.*$";
            Match match;
            if (Regex.IsMatch(input, pattern))
            {
                match = Regex.Match(input, pattern);
                contact.lastname = match.Groups[1].Value;
                contact.firstname = match.Groups[2].Value;
                contact.middlename = match.Groups[3].Value;
            }
            else
            {
                // Takes the first two tokens as surname and first name, and everything after them
                // as the patronymic. Both alternatives of the last group capture the rest of the
                // string, including multi-word patronymics with the listed endings.
                string pattern2 = @"^(\S+)\s+(\S+)\s+(.+\s+(?:оглы|кызы|уулу|зы|заде|глы)|.+)$";
                Match match2 = Regex.Match(input, pattern2, RegexOptions.IgnoreCase);
                if (match2.Success)
                {
                    contact.lastname = match2.Groups[1].Value;
                    contact.firstname = match2.Groups[2].Value;
                    contact.middlename = match2.Groups[3].Value;
                }
                else
                {
                    // Fallback for names with fewer than three parts. For example, two words give
                    // surname and first name with an empty patronymic, and one word gives only a
                    // surname.
                    string[] strArray = input.Split(new char[] { ' ' });
                    contact.lastname = (strArray.Length > 0) ? strArray[0] : "";
                    contact.firstname = (strArray.Length > 1) ? strArray[1] : "";
                    contact.middlename = (strArray.Length > 2) ? string.Join(" ", strArray.Skip<string>(2)) : "";
                }
            }
        }

        /// <summary>
        /// Окончательная очистка действий по учёту операций из банковской выписки
        /// </summary>
        public void ResetOperations()
        {
            // Clears choices and link data on every row of the current statement. Status is kept,
            // so GetStatementSummary still sees the statuses set at load time.
            foreach (BankStatementRow operation in this.OperationsList)
            {
                operation.SelectedAction = OperationActions.NotSelected;
                operation.Category = string.Empty;
                operation.SubCategory = string.Empty;
                operation.ConnectedOutcomeId = Guid.Empty;
                operation.ContactId = Guid.Empty;
                operation.CurClaimId = Guid.Empty;
                operation.ShouldAddClaim = false;
                operation.Queue = 0;
                operation.IsOutcomeOnProcedure = false;
                operation.Notes = string.Empty;
                operation.PaymentBasing = string.Empty;
            }
        }
        /// <summary>
        /// Загрузка доступных расчётных счетов должника
        /// </summary>
        private void LoadDebtorAccounts()
        {
            // Queried for the procedure given to the constructor; every returned row becomes one
            // BankAccountInfo.
            DeptorAccountDS ds = this.dataImporter.GetDeptorAccounts(this.managerProcedureId);
            List<BankAccountInfo> list = new List<BankAccountInfo>();
            foreach (DeptorAccountDS.DeptorAccountRow row in ds.DeptorAccount)
            {
                BankAccountInfo item = new BankAccountInfo();
                item.DebtorAccountId = row.deptor_account_id;
                item.PaymentAccount = row.account;
                item.BankName = row._bank_name;

                // A missing account type is treated as the enum value 0.
                int accountType = 0;
                if (!row.Isaccount_typeNull())
                {
                    accountType = (int)row.account_type;
                }
                // Each debtor account triggers its own accounting-account query through
                // GetAccountIdForType.
                Guid guid = this.GetAccountIdForType((AccountTypeEnum)accountType);
                if (guid != Guid.Empty)
                {
                    // The accounting account id and the purpose are set together only when a
                    // matching accounting account exists.
                    item.AccountId = guid;
                    item.AccountType = (AccountTypeEnum)accountType;
                }
                else
                {
                    // Without a matching accounting account, the purpose is reported as having no
                    // appointment, whatever the stored type was.
                    item.AccountType = AccountTypeEnum.WithoutAppointment;
                }
                list.Add(item);
            }
            this.debtorAccounts = list;
        }

        /// <summary>
        /// Получение заголовка назначения расчётного счёта
        /// </summary>
        /// <param name="accountType">Тип назначения</param>
        /// <returns>Заголовок в виде строки</returns>
        public string GetAccountTypeTitle(AccountTypeEnum accountType)
        {
            // Display title for each purpose. Unlike GetAccountTypeLabel, any value outside the
            // four listed ones throws.
            switch (accountType)
            {
                case AccountTypeEnum.Primary:
                    return "Основной";

                case AccountTypeEnum.Mortgage:
                    return "Залоговый";

                case AccountTypeEnum.Makings:
                    return "Для задатков";

                case AccountTypeEnum.WithoutAppointment:
                    return "Без назначения";
            }
            // Reached only for values other than the four handled above.
            throw new ArgumentException("Неверный тип назначения счёта должника");
        }

        /// <summary>
        /// Получение наименования назначения расчётного счёта
        /// </summary>
        /// <param name="accountType">Тип назначения</param>
        /// <returns>Наименование в виде строки</returns>
        public string GetAccountTypeLabel(AccountTypeEnum accountType)
        {
            // Short label for each purpose. Any other value, including WithoutAppointment, gives
            // an empty string instead of an exception.
            string moveSort = string.Empty;
            switch (accountType)
            {
                case AccountTypeEnum.Primary:
                    moveSort = "Основной";
                    break;

                case AccountTypeEnum.Mortgage:
                    moveSort = "Залоговый";
                    break;

                case AccountTypeEnum.Makings:
                    moveSort = "Задатки";
                    break;

                default:
                    moveSort = string.Empty;
                    break;
            }
            return moveSort;
        }

        /// <summary>
        /// Получение идентификатора (Guid) назначения расчётного счета для типа счёта
        /// </summary>
        /// <param name="accountType">Тип назначения</param>
        /// <returns>Идентификатор (Guid) назначения</returns>
        private Guid GetAccountIdForType(AccountTypeEnum accountType)
        {
            // Loads the procedure's accounting accounts; an empty set means no purpose can be
            // mapped.
            AccountDS ds = this.dataImporter.GetAccounts(this.managerProcedureId);
            if (ds.Account.Count == 0)
            {
                return Guid.Empty;
            }
            // Purposes without an accounting group skip the search and yield Guid.Empty.
            AccountingGroupsEnum enum2 = this.GetAccountingGroup(accountType);
            AccountDS.AccountRow row = null;
            if (enum2 != AccountingGroupsEnum.NotDefined)
            {
                // The first account in the group is returned, even if several accounts belong to
                // it.
                row = this.FindAccountByGroup(ds, enum2);
            }
            if (row != null)
            {
                return row.account_id;
            }
            return Guid.Empty;
        }

        /// <summary>
        /// Поиск в хранилище назначение расчётного счёта заданного типа
        /// </summary>
        /// <param name="accounts">Хранилище возможных типов назначения</param>
        /// <param name="group">Группа учёта</param>
        /// <returns>Строка с данными о  типе назначения</returns>
        private AccountDS.AccountRow FindAccountByGroup(AccountDS accounts, AccountingGroupsEnum group)
        {
            foreach (AccountDS.AccountRow row in accounts.Account)
            {
                // Rows with a null group never match; the group is compared as the enum's integer
                // value.
                if (!row.Isaccount_groupNull() && (row.account_group == ((int)group)))
                {
                    return row;
                }
            }
            return null;
        }

        /// <summary>
        /// Получение группы учёта по типу назначения расчётного счёта
        /// </summary>
        /// <param name="accountType">Тип назначения</param>
        /// <returns>Группа учёта</returns>
        private AccountingGroupsEnum GetAccountingGroup(AccountTypeEnum accountType)
        {
            // Primary maps to the debtor-funds group, Mortgage and Makings to their namesakes, and
            // any other value to NotDefined.
            switch (accountType)
            {
                case AccountTypeEnum.Primary:
                    return AccountingGroupsEnum.DebtorsFounds;

                case AccountTypeEnum.Mortgage:
                    return AccountingGroupsEnum.Mortgage;

                case AccountTypeEnum.Makings:
                    return AccountingGroupsEnum.Makings;
            }
            return AccountingGroupsEnum.NotDefined;
        }

        /// <summary>
        /// Counts the current rows into categories for the summary line. Counting considers both
        /// the status set at load and the action chosen since then, so a category can change after
        /// ResetOperations or user edits.
        /// </summary>
        public string GetStatementSummary()
        {
            OperationActions addNewAction, confirmedAction, ignoreAction, notSelectedAction;
            JoinIssueKind[] contactOrJoinStatuses;
            JoinIssueKind[] duplicateStatuses;
            JoinIssueKind[] duplicateCountStatuses;

            addNewAction = OperationActions.AddNewOperation;
            confirmedAction = OperationActions.Confirmed;
            notSelectedAction = OperationActions.NotSelected;
            ignoreAction = OperationActions.IgnoreOperation;
            OperationActions createClaimPaymentAction = OperationActions.CreateCurClaimPayment;
            JoinIssueKind oneOutcomeStatus = JoinIssueKind.OneOutcomeJoin;
            contactOrJoinStatuses = new JoinIssueKind[] { JoinIssueKind.IncomeContactNotFound, JoinIssueKind.ManyOutcomesJoin, JoinIssueKind.OutcomeContactNotFound, JoinIssueKind.ManyCurClaimsJoin };
            duplicateStatuses = new JoinIssueKind[] { JoinIssueKind.DuplicateIncome, JoinIssueKind.DuplicateOutcome };
            int total = this.OperationsList.Count;
            int newCount = (
                from operation in this.OperationsList
                where operation.SelectedAction == addNewAction
                select operation).Count();
            // Counts rows explicitly set to Confirmed, plus rows whose load found exactly one
            // expense but whose action was later cleared to NotSelected.
            int confirmedCount = (
                from operation in this.OperationsList
                where (operation.SelectedAction == confirmedAction) || ((operation.Status == oneOutcomeStatus) && (operation.SelectedAction == notSelectedAction))
                select operation).Count();
            // Counts claim payments the same way: rows with that action, plus one-claim rows whose
            // action was cleared.
            int claimCount = (
                from operation in this.OperationsList
                where (operation.SelectedAction == createClaimPaymentAction) || ((operation.Status == JoinIssueKind.OneCurClaimJoin) && (operation.SelectedAction == notSelectedAction))
                select operation).Count();
            // A row needs clarification when it is ignored without being a duplicate, or when its
            // status is a contact-not-found or many-candidates case with no action chosen. For
            // example, a ManyOutcomesJoin row left NotSelected counts here.
            int unclearCount = (
                from operation in this.OperationsList
                where (!duplicateStatuses.Contains(operation.Status) && (operation.SelectedAction == ignoreAction)) || ((contactOrJoinStatuses.Contains(operation.Status) && (operation.SelectedAction == notSelectedAction)))
                select operation).Count();
            duplicateCountStatuses = new JoinIssueKind[] { JoinIssueKind.DuplicateIncome, JoinIssueKind.DuplicateOutcome };
            // Duplicates are counted by status alone, whatever action is selected.
            int duplicateCount = (
                from operation in this.OperationsList
                where duplicateCountStatuses.Contains(operation.Status)
                select operation).Count();
            // The total is always reported; each other count appears only when it is above zero.
            return this.BuildSummary(total, newCount, confirmedCount, duplicateCount, unclearCount, claimCount);
        }

        private string BuildSummary(int total, int newCount, int confirmedCount, int duplicateCount, int unclearCount, int claimCount)
        {
            StringBuilder builder = new StringBuilder();
            // The count is passed to StringUtils.GetWordEnding with three candidate endings, which
            // picks the endings of the participle and the noun for that count.
            builder.AppendFormat("Прочитан{0} {1} запис{2}", StringUtils.GetWordEnding(total, "а", "о", "о"), total, StringUtils.GetWordEnding(total, "ь", "и", "ей"));
            if (duplicateCount > 0)
            {
                // The already-recorded clause uses the same three-way ending choice for the word
                // after its count.
                builder.AppendFormat(", учтено ранее - {0} запис{1}", duplicateCount, StringUtils.GetWordEnding(duplicateCount, "ь", "и", "ей"));
            }
            if (newCount > 0)
            {
                builder.AppendFormat(", будет создано движений средств - {0}", newCount);
            }
            if (confirmedCount > 0)
            {
                builder.AppendFormat(", будет подтверждено расходов - {0}", confirmedCount);
            }
            if (claimCount > 0)
            {
                builder.AppendFormat(", текущих требований - {0}", claimCount);
            }
            if (unclearCount > 0)
            {
                // The clarification clause is appended last, so it always ends the summary when
                // present.
                builder.AppendFormat(", требуют уточнения - {0} запис{1}", unclearCount, StringUtils.GetWordEnding(unclearCount, "ь", "и", "ей"));
            }
            return builder.ToString();
        }

    }
}
