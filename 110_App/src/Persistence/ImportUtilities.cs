namespace Persistence
{
    using System;
    using System.Globalization;
    using System.Linq;
    using System.Windows.Forms;

    using App.Reports;
    using App.Resources;
    using App.Shared;
    using CreditorRegistry;

    using OBVEVO.Domain.Bank;

    /// <summary>
    /// Класс инициализирующий список проверенных на корректность данных импортируемых счетов
    /// </summary>
    public static class ImportUtilities
    {
        #region Публичные методы

        /// <summary>
        /// Определяет известен ли системе контакт для заданного банковского счета 
        /// </summary>
        /// <param name="account">Банковский счет, для которого идет проверка известен ли системе контакт</param>
        /// <returns>Проверка известен ли системе контакт</returns>
        public static bool HasContactId(d account)
        {
            // A missing bank object and an empty ContactId both count as unknown.
            return !string.IsNullOrEmpty(account.e?.ContactId);
        }

        /// <summary>
        /// Проверяет, что операция является валидной для банковского счета.
        /// </summary>
        /// <param name="account">Банковский счет.</param>
        /// <returns>Результат операции.</returns>
        public static bool NeedsCloseDate(d account)
        {
            // Only operations at indexes 1 and 3 need a close date. Every other operation passes,
            // so true here means the check does not apply. The operation field must not be null.
            if (closingOperations[1] != account.amed.ToLower() 
                && closingOperations[3] != account.amed.ToLower()) 
            {
                return true; // проверка не нужна.
            }

            // An empty close date fails for the operations that need one.
            if (string.IsNullOrEmpty(account.C))
            {
                return false; // не заполнено
            }

            // The date must match the exact format from StringTable.ci.
            return IsValidDate(account.C);
        }

        /// <summary>
        /// Определяет корректность операции транзакции над счетом
        /// </summary>
        /// <param name="operation">Операция транзакции</param>
        /// <returns>Корректность операции</returns>
        public static bool IsKnownColumn(string operation)
        {
            // Only the input is lowered before the lookup, so the list entries must already be in
            // the form being compared.
            if (string.IsNullOrEmpty(operation)) return false;

            return closingOperations.Contains(operation.ToLower());
        }

        /// <summary>
        /// Определяет корректность номера счета
        /// </summary>
        /// <param name="number">Номер счета</param>
        /// <returns>Корректность номера</returns>
        public static bool IsShortText(string number)
        {
            if (string.IsNullOrEmpty(number)) return false;

            // At most 20 characters: a 20-character number passes, a 21-character one fails. Empty
            // input also fails.
            if (number.Length > 20) return false;

            return true;
        }

        /// <summary>
        /// Определяет способ разрешения конфликта, когда в системе уже имеется дебиторский счет с таким номером
        /// </summary>
        /// <param name="account">Банковский счет</param>
        /// <param name="existingAccounts">Список имеющихся дебиторских банковских счетов</param>
        /// <returns>Способ разрешения конфликта</returns>
        public static bool TryMatchBank(d account, AccountSet existingAccounts)
        {
            // Accounts are matched on number, and the first existing entry wins. On a match its id
            // is copied into account.A and false is returned, so true means no existing account
            // has this number.
            AccountSet.AccountEntry existing = existingAccounts.A.FirstOrDefault(entry => entry.B == account.a);
            if (existing != null)
            {
                account.A = existing.A.ToString();
                return false;
            }

            return true;
        }

        /// <summary>
        /// Проверяет, что строка содержит дату в ожидаемом формате.
        /// </summary>
        /// <param name="text">Проверяемая строка</param>
        /// <returns>Результат проверки</returns>
        private static bool IsValidDate(string text)
        {
            // A null format provider means the current culture. DateTimeStyles.None rejects
            // leading or trailing spaces.
            var parsed = DateTime.TryParseExact(text, StringTable.ci(), null, DateTimeStyles.None, out DateTime _);

            return parsed;
        }

        /// <summary>
        /// Открывает диалог с информацией об ошибках в банках.
        /// </summary>
        /// <param name="repository">Информация о счетах.</param>
        /// <param name="owner">Родительское окно.</param>
        /// <returns>Результат работы диалога.</returns>
        public static bool ShowImportDialog(this PaymentRepository repository, IWin32Window owner)
        {
            // The dialog is modal. Banks are applied only on OK; any other result leaves the
            // repository unchanged.
            var form = new WebImportForm(BuildImportResult(repository));
            if (form.ShowDialog(owner) == DialogResult.OK)
            {
                ApplyFoundBanks(repository, form.GetResult());
                return true;
            }

            return false;
        }

        /// <summary>
        /// Открывает диалог с информацией об ошибках в банках и возможностью редактирования счетов
        /// </summary>
        /// <param name="repository">Информация о счетах</param>
        /// <param name="debtorId">Идентификатор дебитора</param>
        /// <param name="date">Дата разрешения конфликта</param>
        /// <param name="lookup">Поиск банков</param>
        /// <param name="accounts">Список имеющихся дебиторских банковских счетов</param>
        /// <param name="creditorId">Идентификатор кредитора счета</param>
        /// <param name="dealId">Идентификатор сделки счета</param>
        /// <param name="accountId">Идентификатор счета</param>
        /// <param name="owner">Родительское окно</param>
        /// <returns>Результат диалога</returns>
        public static bool ShowDetailedImportDialog(
            this PaymentRepository repository, 
            string debtorId, 
            DateTime date, 
            IBankLookup lookup, 
            AccountSet accounts, 
            Guid creditorId, 
            Guid dealId, 
            Guid accountId, 
            IWin32Window owner)
        {
            // Same as ShowImportDialog, but this form also gets the context that OpenMatchDialog
            // needs to open account editors.
            var form = new WebImportForm(BuildImportResult(repository), debtorId, date, lookup, accounts, creditorId, dealId, accountId);
            if (form.ShowDialog(owner) == DialogResult.OK)
            {
                ApplyFoundBanks(repository, form.GetResult());
                return true;
            }

            return false;
        }

        /// <summary>
        /// Заменяет операцию у счетов без даты закрытия.
        /// </summary>
        /// <param name="repository">Коллекция ошибок импорта счетов</param>
        public static void ApplyEarlyCloseDates(this PaymentRepository repository)
        {
            // Only records in the Delete group with the CwV operation change. The original
            // operation is kept in E before being replaced.
            foreach (var record in repository.A(Permissions2.Delete).Where(item => item.amed.ToLower() == StringTable.CwV()))
            {
                record.E = record.amed;
                record.amed = StringTable.bmO();
            }
        }

        /// <summary>
        /// Отмечает, что счета закрыты ранее текущей даты.
        /// </summary>
        /// <param name="repository">Коллекция ошибок импорта счетов</param>
        public static void ApplyDefaultCloseDates(this PaymentRepository repository)
        {
            // Every record in the b group changes, whatever its operation. The old operation is
            // kept in E.
            foreach (var record in repository.A(Permissions2.b))
            {
                record.E = record.amed;
                record.amed = StringTable.CwT();
            }
        }

        /// <summary>
        /// Группирует неизвестные банки по их присутствию в таблице.
        /// </summary>
        /// <param name="repository">Список банковских счетов.</param>
        /// <returns>Неизвестные банки, сгруппированные по их присутствию в таблице.</returns>
        private static ImportResult BuildImportResult(this PaymentRepository repository)
        {
            // Records with the same bank name form one entry. If lines 3 and 7 share a name,
            // LineNumber joins "3" and "7" with the LocalText487 separator. The first record of
            // each group is the one the page edits.
            return new ImportResult()
            {
                NotFoundBanks = repository.A(Permissions2.Write)
                    .GroupBy(record => record.e?.Name)
                    .Select(group => new MissingBankEntry()
                    {
                        LineNumber = string.Join(StringTable.LocalText487(), group.Select(record => record.LineNumber.ToString())),
                        ImportBankName = group.Key,
                        Account = group.FirstOrDefault()
                    })
                    .ToArray(),
                WithMissingCloseDate = repository.A(Permissions2.Delete).ToArray(),
                AddedEarlyAccounts = repository.A(Permissions2.Share).ToArray(),
                SuccessCount = repository.A(Permissions2.Read).Count()
            };
        }

        /// <summary>
        /// Подставляет найденные по имени банки во вновь созданные счета.
        /// </summary>
        /// <param name="repository">Список банковских счетов</param>
        /// <param name="result">Результат загрузки новых счетов</param>
        private static void ApplyFoundBanks(this PaymentRepository repository, ImportResult result)
        {
            // Keys come from one entry per group, so names do not repeat here.
            var foundBanks = result.NotFoundBanks.Where(entry => entry.ImportBankName != null).ToDictionary(entry => entry.ImportBankName, entry => entry.Account);
            foreach (var group in repository.A(Permissions2.Write).GroupBy(record => record.e?.Name))
            {
                if (group.Key != null && foundBanks.ContainsKey(group.Key))
                {
                    // The same BankInfo instances are assigned to every record of the group rather
                    // than copies.
                    BankInfo bank = foundBanks[group.Key].e;
                    BankInfo secondBank = foundBanks[group.Key].F;
                    foreach (AccountRecord record in group)
                    {
                        record.e = bank;
                        record.F = secondBank;
                    }
                }
            }
        }
        #endregion

        /// <summary>
        /// Типы операции над дебиторским счетом, для которых выполняется проверка 
        /// корректного заполнения поля <b>Дата закрытия счета</b>
        /// </summary>
        private static readonly string[] closingOperations = new[] { StringTable.Cwt(), StringTable.CwU(), StringTable.Cwu(), StringTable.CwV() };
    }
}
