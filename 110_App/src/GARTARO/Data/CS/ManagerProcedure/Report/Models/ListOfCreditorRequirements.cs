namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Сведения о реестре требований кредиторов.
    /// </summary>
    public class СведенияОРеестреТребованийКредиторов
    {
        /// <summary>
        /// Список требований кредиторов.
        /// </summary>
        public ТребованиеКредитора[] Список_требований_кредиторов { get; set; }
    }
}
