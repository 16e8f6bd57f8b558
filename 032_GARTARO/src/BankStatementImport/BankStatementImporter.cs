/*
 * Serves bank statement import by wrapping a CreditorDataAccess built over one shared connection:
 * contact lookups by INN or id, searches for matching existing transactions, claim queries and
 * saving new contacts. Transaction searches first try a query by the first contact's INN. When
 * that finds nothing, they fall back to a wider query and keep only rows whose payer equals one of
 * the lowercase name variants from GetPersonalNames. GetContactDisplayName supplies the naming
 * rule used both for that filtering and for filling BankStatementRow contact fields. The case and
 * author ids given to the constructor feed claim lookups and contact change logs, and
 * IsOrganization caches its answer for the life of the instance.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using App.Contacts;
using DebtorAccounts;
using OBVEVO.Common;

namespace BankStatementImport
{
    /// <summary>
    /// Предоставляет сервисы импорта банковских выписок и связанные.
    /// </summary>
    internal class BankStatementImporter
    {
        /// <summary>
        /// Поключение к БД.
        /// </summary>
        private readonly IDbConnection _connection;

        /// <summary>
        /// Провайдер БД. 
        /// </summary>
        private readonly CreditorDataAccess _dbQueryProvider;

        /// <summary>
        /// Ид дела
        /// </summary>
        private Guid _manprocId;

        /// <summary>
        /// Ид автора
        /// </summary>
        private Guid _authorId;

        /// <summary>
        /// True, если выписка является разнарядочной
        /// </summary>
        private bool? _isNaryad;

        /// <summary>
        /// Compared with ContactRow.type_id in GetContactDisplayName to choose the person-style
        /// name format.
        /// </summary>
        private readonly Guid _naryadGuid = new Guid("{00000001-0000-0000-0000-000000000000}");
        /// <summary>
        /// This id and the next two are the procedure types for which IsOrganization returns true.
        /// </summary>
        private readonly Guid _kpEaistGuid = new Guid("{00000009-0000-0000-0000-000000000000}");
        private readonly Guid _kpRtkGuid = new Guid("{0000000A-0000-0000-0000-000000000000}");
        private readonly Guid _kpOvradGuid = new Guid("{0000000B-0000-0000-0000-000000000000}");

        /// <summary>
        /// Инициализирует экземпляр.
        /// </summary>
        /// <param name="manprocId">Ид дела, в котором выполняется обработка.</param>
        /// <param name="authorId">Ид специалиста, осуществлюящего обработку.</param>
        public BankStatementImporter(IDbConnection connection, Guid manprocId, Guid authorId)
        {
            // The data-access object is created over the same connection, so its queries and the
            // transactions started in SaveContacts all run on it.
            this._connection = connection;
            this._dbQueryProvider = new CreditorDataAccess(this._connection);
            this._manprocId = manprocId;
            this._authorId = authorId;
        }

        /// <summary>
        /// Выполняет поиск контрагентов по ИНН.
        /// </summary>
        /// <param name="inn">ИНН контрагента.</param>
        /// <returns>См. выше.</returns>
        public OBVEVO.Data.ContactDS GetContactsByInn(string inn)
        {
            // A null or empty INN returns an empty data set without querying, so
            // GetContactNameByInn then throws its not-found exception.
            if (string.IsNullOrEmpty(inn))
            {
                return new OBVEVO.Data.ContactDS();
            }

            return this._dbQueryProvider.GetContactByInn(inn);
        }

        /// <summary>
        /// Выполняет поиск контрагентов по ИНН.
        /// </summary>
        /// <param name="inn">ИНН контрагента.</param>
        /// <returns>См. выше.</returns>
        public string GetContactNameByInn(string inn)
        {
            // When several contacts share the INN, only the first row in the order the query
            // returns is used.
            OBVEVO.Data.ContactDS ds = this.GetContactsByInn(inn);
            if (ds.Contact.Count > 0)
            {
                return this.GetContactDisplayName(ds.Contact.First());
            }
            else
            {
                throw new Exception("Контрагентов с таким ИНН нет в базе данных");
            }
        }

        /// <summary>
        /// Выполняет поиск контрагентов по ID.
        /// </summary>
        /// <param name="contactId">ID контрагента.</param>
        /// <returns>См. выше.</returns>
        public string GetContactNameById(Guid contactId)
        {
            OBVEVO.Data.ContactDS ds = this._dbQueryProvider.GetContactById(contactId);
            if (ds.Contact.Count > 0)
            {
                return this.GetContactDisplayName(ds.Contact.First());
            }
            else
            {
                throw new Exception("Контрагента с таким ID нет в базе данных");
            }
        }

        /// <summary>
        /// Выполняет поиск контрагентов по ID.
        /// </summary>
        /// <param name="contactId">ID контрагента.</param>
        /// <returns>См. выше.</returns>
        public OBVEVO.Data.ContactDS.ContactRow GetContactRowById(Guid contactId)
        {
            // Returns null instead of throwing, unlike GetContactNameById; FillEntryContactById
            // relies on FillEntryContact to reject that null.
            OBVEVO.Data.ContactDS ds = this._dbQueryProvider.GetContactById(contactId);
            if (ds.Contact.Count > 0)
            {
                return ds.Contact.First();
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Выполняет поиск платежей по номеру счета, дате и сумме.
        /// </summary>
        /// <param name="sum">Сумма.</param>
        /// <param name="paymentDate">Дата платежа.</param>
        /// <param name="numberAccount">Расчетный счет.</param>
        /// <param name="debtorId">ID дела.</param>
        /// <param name="inn">ИНН контрагента.</param>
        /// <returns>См. выше.</returns>
        public OBVEVO.Data.AccountDS GetAccountTransactionsByInn(decimal sum, DateTime paymentDate, string numberAccount, Guid debtorId, string inn)
        {
            // Passes straight through to the INN query, without the name-based fallback used by
            // GetAccountTransactionsForContacts.
            return this._dbQueryProvider.FindDuplicateTransactionsWithInn(sum, paymentDate, numberAccount, debtorId, inn);
        }

        /// <summary>
        /// Выполняет поиск платежей по номеру счета, дате и сумме.
        /// </summary>
        /// <param name="sum">Сумма.</param>
        /// <param name="paymentDate">Дата платежа.</param>
        /// <param name="numberAccount">Расчетный счет.</param>
        /// <param name="debtorId">ID дела.</param>
        /// <param name="contactDS">Контрагенты.</param>
        /// <returns>См. выше.</returns>
        public OBVEVO.Data.AccountDS GetAccountTransactionsForContacts(decimal sum, DateTime paymentDate, string numberAccount, Guid debtorId, OBVEVO.Data.ContactDS contactDS)
        {
            // Without contacts there is no INN or name to match, so an empty AccountDS is
            // returned.
            if (contactDS.Contact.Count == 0)
            {
                return new OBVEVO.Data.AccountDS();
            }

            // Only the first contact's INN is used for this query; a non-empty result is returned
            // as is, without name filtering.
            OBVEVO.Data.AccountDS ds = this._dbQueryProvider.FindDuplicateTransactionsWithInn(sum, paymentDate, numberAccount, debtorId, contactDS.Contact[0].inn);

            if (ds.AccountTransaction.Count > 0)
            {
                return ds;
            }

            // Fallback: search without the INN, then keep only rows whose lowercased payer equals
            // one of the name variants exactly, not as a substring.
            List<string> personalNames = this.GetPersonalNames(contactDS);
            ds = this._dbQueryProvider.FindDuplicateTransactions(sum, paymentDate, numberAccount, debtorId);
            if (ds.AccountTransaction.Count > 0)
            {
                // Walks backwards so that removing a row does not shift the indexes of rows still
                // to be visited.
                for (int i = ds.AccountTransaction.Count - 1; i >= 0; i--)
                {
                    OBVEVO.Data.AccountDS.AccountTransactionRow accountTransactionRow = ds.AccountTransaction[i];
                    string payerName = accountTransactionRow.payer.ToLower();
                    if (!personalNames.Contains(payerName))
                    {
                        ds.AccountTransaction.RemoveAccountTransactionRow(accountTransactionRow);
                    }
                }
            }
            return ds;
        }

        /// <summary>
        /// For each contact, adds the lowercased full and short organization forms of its display
        /// name, plus the display name itself when it differs from both. Repeats across contacts
        /// are kept, which does not affect the Contains checks.
        /// </summary>
        private List<string> GetPersonalNames(OBVEVO.Data.ContactDS contactDS)
        {
            var personalNames = new List<string>();
            foreach (OBVEVO.Data.ContactDS.ContactRow row in contactDS.Contact)
            {
                string shortname = this.GetContactDisplayName(row);

                string fullName = StringUtils.GetOrganizationFullName(shortname).ToLower();
                string shotName = StringUtils.GetOrganizationShortName(shortname).ToLower();
                shortname = shortname.ToLower();

                personalNames.Add(fullName);
                personalNames.Add(shotName);
                if (shortname != fullName && shortname != shotName)
                {
                    personalNames.Add(shortname);
                }
            }

            return personalNames;
        }

        /// <summary>
        /// Contacts whose type_id equals _naryadGuid are shown as "last first middle", with each
        /// part trimmed and nulls treated as empty. The outer Trim only removes spaces at the ends,
        /// so a missing first name leaves two spaces between the other parts, e.g. "A  C". Every
        /// other contact gets the organization short form of its lastname.
        /// </summary>
        public string GetContactDisplayName(OBVEVO.Data.ContactDS.ContactRow row)
        {
            string shortName;
            if (row.type_id == this._naryadGuid)
            {
                string lastname = row?.lastname ?? string.Empty;
                string firstname = row?.firstname ?? string.Empty;
                string middlename = row?.middlename ?? string.Empty;
                lastname = lastname.Trim();
                firstname = firstname.Trim();
                middlename = middlename.Trim();
                shortName = string.Format("{0} {1} {2}", lastname, firstname, middlename).Trim();
            }
            else
            {
                shortName = StringUtils.GetOrganizationShortName(row.lastname.Trim());
            }

            return shortName;
        }

        /// <summary>
        /// Выполняет поиск платежей по номеру счета, дате и сумме.
        /// </summary>
        /// <param name="inn">ИНН контрагента.</param>
        /// <param name="sum">Сумма.</param>
        /// <param name="date">Дата фйла.</param>
        /// <param name="debtorId">ID дела.</param>
        /// <returns>См. выше.</returns>
        public OBVEVO.Data.AccountDS GetAccountTransactionsForInn(string inn, decimal sum, DateTime date, Guid debtorId)
        {
            // The time of day is dropped here and again in the next method, so both queries
            // compare by calendar date.
            OBVEVO.Data.ContactDS contactDS = this.GetContactsByInn(inn);

            return this.GetAccountTransactionsForContactSet(contactDS, sum, date.Date, debtorId);
        }

        /// <summary>
        /// Выполняет поиск платежей по номеру счета, дате и сумме.
        /// </summary>
        /// <param name="contactDS">Контрагенты.</param>
        /// <param name="sum">Сумма.</param>
        /// <param name="date">Дата фйла.</param>
        /// <param name="debtorId">ID дела.</param>
        /// <returns>См. выше.</returns>
        public OBVEVO.Data.AccountDS GetAccountTransactionsForContactSet(OBVEVO.Data.ContactDS contactDS, decimal sum, DateTime date, Guid debtorId)
        {
            // Same two-step pattern as GetAccountTransactionsForContacts, but over unconfirmed
            // outcomes: a query by the first contact's INN, then a query by sum and date only,
            // filtered by payer name.
            if (contactDS.Contact.Count == 0)
            {
                return new OBVEVO.Data.AccountDS();
            }

            OBVEVO.Data.AccountDS ds = this._dbQueryProvider.GetUnconfirmedOutcomesByInn(sum, date.Date, debtorId, contactDS.Contact[0].inn);

            if (ds.AccountTransaction.Count > 0)
            {
                return ds;
            }

            ds = this._dbQueryProvider.GetUnconfirmedOutcomes(sum, date.Date, debtorId);
            if (ds.AccountTransaction.Count > 0)
            {
                // Name variants are built only when the fallback query returned rows.
                List<string> personalNamesList = this.GetPersonalNames(contactDS);
                for (int i = ds.AccountTransaction.Count - 1; i >= 0; i--)
                {
                    OBVEVO.Data.AccountDS.AccountTransactionRow accountTransactionRow = ds.AccountTransaction[i];
                    if (!personalNamesList.Contains(accountTransactionRow.payer.ToLower()))
                    {
                        ds.AccountTransaction.RemoveAccountTransactionRow(accountTransactionRow);
                    }
                }
            }

            return ds;
        }

        /// <summary>
        /// Выполняет поиск должников по биллингу.
        /// </summary>
        /// <param name="debtorId">ID дела.</param>
        /// <returns>См. выше.</returns>
        public OBVEVO.Data.DeptorAccountDS GetDeptorAccounts(Guid debtorId)
        {
            return this._dbQueryProvider.GetDeptorAccounts(debtorId);
        }

        /// <summary>
        /// Выполняет поиск должников по бухгалтерии.
        /// </summary>
        /// <param name="debtorId">ID дела.</param>
        /// <returns>См. выше.</returns>
        public OBVEVO.Data.AccountDS GetAccounts(Guid debtorId)
        {
            return this._dbQueryProvider.GetAccounts(debtorId);
        }

        /// <summary>
        /// Выполняет поиск расчетных счетов.
        /// </summary>
        public IEnumerable<string> GetPayerNames(string name)
        {
            return this._dbQueryProvider.GetAccountCategoryNames(name);
        }
        
        /// <summary>
        /// Проверяет, является ли выписка разнарядочной или нет.
        /// </summary>
        /// <param name="naryadId">ID выписки.</param>
        /// <returns>См. выше.</returns>
        public bool IsOrganization(Guid naryadId)
        {
            // Computed once: the naryadId of the first call decides the cached value, and later
            // calls return it whatever id they pass.
            if (!this._isNaryad.HasValue)
            {
                Guid planType = this._dbQueryProvider.GetProcedureType(naryadId);
                this._isNaryad = planType == this._kpEaistGuid || planType == this._kpRtkGuid || planType == this._kpOvradGuid;
            }

            return this._isNaryad.Value;
        }

        /// <summary>
        /// Получаем список дел по разнарядочной
        /// </summary>
        public IList<ClaimInfo> GetClaimAccounts(string fileBankStatement, decimal sum, DateTime paymentDate)
        {
            // Claims are looked up within the case id passed to the constructor.
            return _dbQueryProvider.GetCurrentClaims(fileBankStatement, sum, paymentDate, this._manprocId);
        }

        /// <summary>
        /// Выполняем поиск назначений
        /// </summary>
        public GARTARO.Data.CS.ImportBankStatement.Forms.CurClaimProps.ClaimDetails GetClaimProps(Guid contactId)
        {
            return this._dbQueryProvider.GetClaimDetails(contactId);
        }

        /// <summary>
        /// Добавляет контрагентов.
        /// </summary>
        /// <param name="contactDS">Контрагенты.</param>
        /// <param name="tr">тр.</param>
        public void SaveContacts(OBVEVO.Data.ContactDS contactDS, IDbTransaction tr = null)
        {
            // Only rows in the Added state are saved. GetChanges returns null when nothing was
            // added, and then the method returns without touching the database.
            OBVEVO.Data.ContactDS data = (OBVEVO.Data.ContactDS)contactDS.GetChanges(DataRowState.Added);
            if (data == null || data.Contact.Count == 0)
            {
                return;
            }

            // When the caller passes a transaction, this method neither commits nor rolls it back,
            // so the caller owns its outcome. Otherwise a ReadCommitted transaction is opened on
            // the shared connection and committed after all rows are written.
            IDbTransaction transaction = tr;
            try
            {
                if (transaction == null)
                {
                    transaction = this._connection.BeginTransaction(IsolationLevel.ReadCommitted);
                }

                foreach (OBVEVO.Data.ContactDS.ContactRow row in data.Contact)
                {
                    // Each contact insert is followed by its change-log entry carrying the case
                    // and author ids, both in the same transaction, so with a local transaction a
                    // failure rolls back contacts and logs together.
                    this._dbQueryProvider.InsertContact(row, transaction);

                    this._dbQueryProvider.InsertContactLog(this._manprocId, this._authorId, row, transaction);
                }

                if (tr == null)
                {
                    transaction.Commit();
                }
            }
            catch
            {
                // Rolls back only a transaction started here; the original exception is rethrown
                // unchanged in both cases.
                if (tr == null && transaction != null)
                {
                    transaction.Rollback();
                }
                throw;
            }
        }

        /// <summary>
        /// An unknown contactId makes GetContactRowById return null, which FillEntryContact rejects
        /// with an ArgumentNullException for rowContact.
        /// </summary>
        public void FillEntryContactById(BankStatementRow operation, Guid contactId)
        {
            if (operation == null)
            {
                throw new ArgumentNullException("operation");
            }

            OBVEVO.Data.ContactDS.ContactRow rowContact = this.GetContactRowById(contactId);
            this.FillEntryContact(operation, rowContact);
        }

        public void FillEntryContact(BankStatementRow operation, OBVEVO.Data.ContactDS.ContactRow rowContact)
        {
            if (operation == null)
            {
                throw new ArgumentNullException("operation");
            }

            if (rowContact == null)
            {
                throw new ArgumentNullException("rowContact");
            }

            // Overwrites the entry's ContactId, ContactName and ContactINN with values from the
            // database contact; the DocumentContactName and DocumentContactINN read from the
            // statement are not changed here.
            operation.ContactId = rowContact.contact_id;
            operation.ContactName = this.GetContactDisplayName(rowContact);
            operation.ContactINN = rowContact.inn;
        }
    }
}
