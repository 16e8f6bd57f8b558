using System;

namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    /// <summary>
    /// One account of the debtor. AccountNumber and BIK are text, so leading zeros are kept as
    /// entered. OpenDate is DateTime.MinValue and Balance is 0 when not set.
    /// </summary>
    public class BankAccount
    {
        /// <summary>
        /// Наименование банка
        /// </summary>
        public string BankName { get; set; }

        /// <summary>
        /// Адрес банка
        /// </summary>
        public AddressType Address { get; set; }

        /// <summary>
        /// Номер счета
        /// </summary>
        public string AccountNumber { get; set; }

        /// <summary>
        /// БИК
        /// </summary>
        public string BIK { get; set; }

        /// <summary>
        /// Тип счета
        /// </summary>
        public string AccountType { get; set; }

        /// <summary>
        /// Валюта счета
        /// </summary>
        public string Currency { get; set; }

        /// <summary>
        /// Дата открытия счета
        /// </summary>
        public DateTime OpenDate { get; set; }

        /// <summary>
        /// Остаток на дату направления заявления
        /// </summary>
        public decimal Balance { get; set; }
    }
}
