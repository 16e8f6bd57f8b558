namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Сведения о субсидиарке.
    /// </summary>
    public class СведенияОСубсидиарке
    {
        /// <summary>
        /// Список субсидиарок.
        /// </summary>
        public Субсидиарка[] Список_субсидиарок { get; set; }
        /// <summary>
        /// Сумма требований.
        /// </summary>
        public string Сумма_требований { get; set; }
    }
}
