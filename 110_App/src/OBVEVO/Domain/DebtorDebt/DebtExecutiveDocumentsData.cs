namespace OBVEVO.Domain.DebtorDebt
{
    /// <summary>
    /// Writ and enforcement stage of a debt. Received, initiated and completed flags are stored
    /// separately and nothing here ties them to their dates, number, bailiff or end reason, so a
    /// completed proceeding may have an empty completion date.
    /// </summary>
    public class DebtExecutiveDocumentsData
    {
        /// <summary>
        /// Получен исполнительный лист
        /// </summary>
        public bool IsExecutiveListReceived { get; set; }
        /// <summary>
        /// Серия документа
        /// </summary>
        public string DocSeries { get; set; }
        /// <summary>
        /// Номер документа
        /// </summary>
        public string DocNumber { get; set; }
        /// <summary>
        /// Дата документа
        /// </summary>
        public string DocDate { get; set; }
        /// <summary>
        /// Сумма
        /// </summary>
        public string ExecutiveListSum { get; set; }
        /// <summary>
        /// Открыто исполнительное производство
        /// </summary>
        public bool IsEnforcementProceedingsInitiated { get; set; }
        /// <summary>
        /// Дата начала исполнительного производства
        /// </summary>
        public string DateOfInitiationOfEnforcementProceedings { get; set; }
        /// <summary>
        /// Номер исполнительного производства
        /// </summary>
        public string NumberOfEnforcementProceedings { get; set; }
        /// <summary>
        /// ФИО судебного пристава
        /// </summary>
        public string NameOfTheBailiff { get; set; }
        /// <summary>
        /// Признак 'исполнительное производство окончено'
        /// </summary>
        public bool IsEnforcementProceedingsCompleted { get; set; }
        /// <summary>
        /// Дата окончания исполнительного производства
        /// </summary>
        public string DateOfCompletionOfTheEnforcementProceedings { get; set; }
        /// <summary>
        /// Причина окончания исполнительного производства
        /// </summary>
        public string EndReason { get; set; }
        /// <summary>
        /// Примечение
        /// </summary>
        public string Notes { get; set; }
    }
}
