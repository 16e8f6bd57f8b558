using System.Runtime.Serialization;

namespace GARTARO.Domain.DebtorDebt
{    
    /// <summary>
    /// Bankruptcy details of a debtor's own debtor. DataMember names set the JSON keys only for
    /// serializers that honor them.
    /// </summary>
    public class DebitorBankruptcyData
    {
        /// <summary>
        /// Статус банкотства
        /// </summary>
        [DataMember(Name = "bankruptStatus")]
        public string BankruptStatus { get; set; }

        /// <summary>
        /// Номер дела
        /// </summary>
        [DataMember(Name = "caseNumber")]
        public string CaseNumber { get; set; }

        /// <summary>
        /// Включены ли в реесторт
        /// </summary>
        [DataMember(Name = "isIncludeInRegistrySend")]
        public bool IsIncludeInRegistrySend { get; set; }

        /// <summary>
        /// Дата включения в реестр
        /// </summary>
        [DataMember(Name = "includeInRegistrySendDate")]
        public string IncludeInRegistrySendDate { get; set; }

        /// <summary>
        /// Примечание
        /// </summary>
        [DataMember(Name = "notes")]
        public string Notes { get; set; }

        /// <summary>
        /// Флаг показа примечания
        /// </summary>
        [DataMember(Name = "isNotesShown")]
        public bool IsNotesShown { get; set; }
    }
}
