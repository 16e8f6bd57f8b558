namespace OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewModels.DebtorDebtData
{
    /// <summary>
    /// Класс-модель данных для формирования таблицы сведений о задолженности перед кредиторами
    /// </summary>
    public class DebtorDebtPreview
    {
        /// <summary>
        /// №№ п/п
        /// </summary>
        public int RowNumber { get; set; }

        /// <summary>
        /// Наименование (Ф.И.О.) кредитора
        /// </summary>
        public string DebitorName { get; set; }

        /// <summary>
        /// Сумма долга
        /// </summary>
        public string DebtSum { get; set; }

        /// <summary>
        /// в процентах к общей сумме требований кредиторов третьей очереди
        /// </summary>
        public string PercentOfDebt { get; set; }

        /// <summary>
        /// Заявленная сумма
        /// </summary>
        public string ClaimedSum { get; set; }

        /// <summary>
        /// Примечание
        /// </summary>
        public string Annotation { get; set; }

        /// <summary>
        /// ИНН кредитора
        /// </summary>
        /// <remarks>
        /// Добавлено по просьбе пользователей
        /// </remarks>
        public string Inn { get; set; }

        /// <summary>
        /// строка суммы итогов по долгу
        /// </summary>
        public string DebtSumTotal { get; set; }

        /// <summary>
        /// строка суммы итогов по заявленным суммам
        /// </summary>
        public string ClaimedSumTotal { get; set; }

        /// <summary>
        /// Строка итогов процентов
        /// </summary>
        public string PercentTotal { get; set; }
    }
}
