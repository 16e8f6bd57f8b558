namespace OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewModels.SubsidiaryData
{
    /// <summary>
    /// Модель для заполенния таблиц "Привлеченные лица", "Список заявленных требований текущих платежей"
    /// </summary>
    public class SubsidiaryModel
    {
        /// <summary>
        /// Номер строки в таблице secretaiesData и claimed_sessions
        /// </summary>
        public int Номер { get; set; }
        /// <summary>
        /// Привлечённые лица
        /// </summary>
        public string ПривлечённыеЛица { get; set; }
        /// <summary>
        /// Дата Требований (поле Дата в таблице claimed_sessions)
        /// </summary>
        public string ДатаТребований { get; set; }
        /// <summary>
        /// Сумма требований (поле СуммаТребований в таблице claimed_sessions)
        /// </summary>
        public string СуммаТребований { get; set; }
        /// <summary>
        /// Результат (поле Результат в таблице claimed_sessions)
        /// </summary>
        public string Результат { get; set; }
    }
}
