using GARTARO.Data.CS.ImportBankStatement.Model;
using System;

namespace App.Contacts
{
    /// <summary>
    /// Информация о счете должника
    /// </summary>
    internal class BankAccountInfo
    {
        /// <summary>
        /// Конструктор по умолчанию  
        /// </summary> 
        public BankAccountInfo()
        {

        }
        /// <summary>
        /// Id банковского счета в системе АМИ у должника
        /// </summary>
        public Guid DebtorAccountId { get; set; }

        /// <summary>
        /// Id справочного банковского счета
        /// </summary>
        public Guid AccountId { get; set; }

        /// <summary>
        /// Наименование банка
        /// </summary>
        public string BankName { get; set; }

        /// <summary>
        /// Номер счета
        /// </summary>
        public string PaymentAccount { get; set; }

        /// <summary>
        /// Тип счета
        /// </summary>
        public AccountTypeEnum AccountType { get; set; }
    }
}
