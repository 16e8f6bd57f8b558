namespace OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewModels.ExpensesData
{
    /// <summary>
    /// Модель данных для формирования таблицы расходов
    /// </summary>
    public class ExpensesModel
    {
        /// <summary>
        /// Номер расхода
        /// </summary>
        public int Num { get; set; }
        /// <summary>
        /// Вид расхода
        /// </summary>
        public string ExpenseType { get; set; }
        /// <summary>
        /// Расходы на выплату + кто получатель
        /// </summary>
        public string ExpenseTarget { get; set; }
        /// <summary>
        /// Сумма
        /// </summary>
        public decimal Sum { get; set; }
        /// <summary>
        /// Дата + № протокола
        /// </summary> 
        public string DateAndProtocolExpense { get; set; }
    }
}
