using System.Collections.Generic;
using GARTARO.Domain.Debtor.BankAccount;


namespace GARTARO.Domain.Accounts
{
    /// <summary>
    /// Класс содержит данные о группе счетов из дерева плана счетов для вывода в отчеты.
    /// Группа - головные счета, столбец - все счета их дочерние.
    /// </summary>
    public class AccountGroupInfo
    {
        /// <summary>
        /// Список счетов в группе плана счетов
        /// </summary>
        public List<DebtorBankAccount> Accounts { get; set; }

        /// <summary>
        /// Примечания
        /// </summary>
        public string Notes { get; set; }

        /// <summary>
        /// Глобальная настройка вывода группы в отчет 
        /// </summary>
        public bool InReport { get; set; }
    }
}
