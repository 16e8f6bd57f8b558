namespace GARTARO.Domain.Debtor.BankAccount
{
    /// <summary>
    /// Банковский счет должника
    /// </summary>
    public class DebtorBankAccount
    {
        /// <summary>
        /// Dates, amounts and balances in this class are all held as strings, so nothing here
        /// checks their format or range; any parsing or validation has to happen where they are
        /// read.
        /// </summary>
        public string DebtorBankAccountId { get; set; }             // ID
        public string BankContactId { get; set; }                   // ContactID - банк- Banks.AddressDataID
        public string BankName { get; set; }                        // Название банка
        public string BankAccountNumber { get; set; }               // № Счета
        public string BankAccountType { get; set; }                 // Тип счета
        /// <summary>
        /// Open and close dates are free text and are not checked against IsBankAccountClosed, so a
        /// closed flag can exist without a close date and the reverse.
        /// </summary>
        public string BankAccountDateOpen { get; set; }             // Дата открытия
        public string BankAccountDateClose { get; set; }            // Дата закрытия
        public bool IsBankAccountClosed { get; set; }               // Счет закрыт
        public bool IsBankAccountBlocked { get; set; }              // Счет заблокирован
        public string BankAccountPurpose { get; set; }              // Назначение счета
        public string Notes { get; set; }                           // Примечания
        public string Inn { get; set; }                             // ИНН
        public string Ogrn { get; set; }                            // ОГРН
        public string Kpp { get; set; }                             // КПП
        public string Bik { get; set; }                             // БИК
        public string Korrschet { get; set; }                       // Корсчет
        public string Address { get; set; }                         // Местонахождение
        public string Addressf { get; set; }                         // Фактический адрес банка
        public string Phone { get; set; }                           // Телефоны
        public string Director { get; set; }                          // Руководитель
        /// <summary>
        /// Remainder, StartingBalance and BalanceOnDate are strings, so a sum over accounts must
        /// parse them and decide how to treat empty or non-numeric values.
        /// </summary>
        public string Remainder { get; set; }                           // Остаток
        public string StartingBalance { get; set; }                        // Начальное сальдо
        public string BalanceOnDate { get; set; }                           // Остаток на
        public string BankAccountStatus { get; set; }               // Статус
    }
}
