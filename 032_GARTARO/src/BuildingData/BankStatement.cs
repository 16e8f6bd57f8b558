using App.Contacts;
using System.Collections.Generic;

namespace BuildingData
{
    /// <summary>
    /// Операции по счету
    /// </summary>
    internal class BankStatement
    {
        /// <summary>
        /// Номер счета
        /// </summary>
        public string AccountNumber { get; set; }

        /// <summary>
        /// Список операций
        /// </summary>
        public List<BankStatementRow> OperationList { get; set; }
    }
}
