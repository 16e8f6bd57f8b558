namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Поступление.
    /// </summary>
    public class Поступление
    {
        /// <summary>
        /// Источник.
        /// </summary>
        public string Источник { get; set; }
        /// <summary>
        /// Дата.
        /// </summary>
        public string Дата { get; set; }
        /// <summary>
        /// Сумма.
        /// </summary>
        public string Сумма { get; set; }
    }
}
