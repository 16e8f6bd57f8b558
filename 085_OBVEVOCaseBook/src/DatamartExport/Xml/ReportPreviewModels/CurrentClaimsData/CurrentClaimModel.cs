namespace OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewModels.CurrentClaimsData
{
    /// <summary>
    /// Модель для формирования строки в таблице Журнал предъявления требований к должнику
    /// </summary>
    public class CurrentClaimModel
    {
        /// <summary>
        /// № строки в журнале
        /// </summary>
        public string ClaimLineNumber { get; set; }
        /// <summary>
        /// Наименование (Ф.И.О.) кредитора
        /// </summary>
        public string CreditorTitle { get; set; }
        /// <summary>
        /// Требования к очередности 
        /// </summary>
        public string Purpose { get; set; }
        /// <summary>
        /// Наименование (Ф.И.О.) представителя кредитора
        /// </summary>
        public string Reason { get; set; }
        /// <summary>
        /// Размер (сумма) требований к должнику
        /// </summary>
        public string Sum { get; set; }
        /// <summary>
        /// Сумма установленного требования
        /// </summary>
        public string HistSum { get; set; }
        /// <summary>
        /// Оставшаяся (неудовлетворенная) сумма требования
        /// </summary>
        public string RestSum { get; set; }
        /// <summary>
        /// Дата предъявления (поступления) требований, указанных в позициях 1, 2, 4, 4, 5, 6, 7, 8, 9
        /// </summary>
        public string Procedure { get; set; }
    }
}
