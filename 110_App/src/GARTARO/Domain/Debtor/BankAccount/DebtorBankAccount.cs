namespace GARTARO.Domain.Debtor.BankAccount
{
    /// <summary>
    /// Bank account of a debtor. Dates and amounts are kept as strings, so any parsing or
    /// formatting happens outside this class.
    /// </summary>
    public class DebtorBankAccount
    {
        /// <summary>
        /// Id счета 
        /// </summary>
        public string DebtorBankAccountId { get; set; }

        /// <summary>
        /// Id банка
        /// </summary>
        public string BankContactId { get; set; }

        /// <summary>
        /// Название банка
        /// </summary>
        public string BankName { get; set; }

        /// <summary>
        /// Номер счета
        /// </summary>
        public string BankAccountNumber { get; set; }

        /// <summary>
        /// Тип счета
        /// </summary>
        public string BankAccountType { get; set; }

        /// <summary>
        /// Дата открытия
        /// </summary>
        public string BankAccountDateOpen { get; set; }

        /// <summary>
        /// Дата закрытия
        /// </summary>
        public string BankAccountDateClose { get; set; }

        /// <summary>
        /// Закрыт
        /// </summary>
        public bool IsBankAccountClosed { get; set; }

        /// <summary>
        /// Заблокирован
        /// </summary>
        public bool IsBankAccountBlocked { get; set; }

        /// <summary>
        /// Назначение счета
        /// </summary>
        public string BankAccountPurpose { get; set; }

        /// <summary>
        /// Краткое описание
        /// </summary>
        public string Notes { get; set; }

        /// <summary>
        /// ИНН банка
        /// </summary>
        public string Inn { get; set; }

        /// <summary>
        /// ОГРН
        /// </summary>
        public string Ogrn { get; set; }

        /// <summary>
        /// КПП банка
        /// </summary>
        public string Kpp { get; set; }

        /// <summary>
        /// БИК банка
        /// </summary>
        public string Bik { get; set; }

        /// <summary>
        /// Кор. счет
        /// </summary>
        public string Korrschet { get; set; }

        /// <summary>
        /// Адрес банка
        /// </summary>
        public string Address { get; set; }

        /// <summary>
        /// Адрес для почты
        /// </summary>
        public string Addressf { get; set; }

        /// <summary>
        /// Телефон
        /// </summary>
        public string Phone { get; set; }

        /// <summary>
        /// Директор
        /// </summary>
        public string Director { get; set; }

        /// <summary>
        /// Сумма попадающая на остаток
        /// </summary>
        public string Remainder { get; set; }

        /// <summary>
        /// Начальный остаток
        /// </summary>
        public string StartingBalance { get; set; }

        /// <summary>
        /// Остаток на дату
        /// </summary>
        public string BalanceOnDate { get; set; }

        /// <summary>
        /// Статус банка
        /// </summary>
        public string BankAccountStatus { get; set; }
    }
}
