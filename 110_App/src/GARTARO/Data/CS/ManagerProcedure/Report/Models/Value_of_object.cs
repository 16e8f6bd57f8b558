namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Стоимость.
    /// </summary>
    public class СтоимостьОбъекта
    {
        /// <summary>
        /// Балансовая стоимость.
        /// </summary>
        public double Балансовая_стоимость { get; set; }

        /// <summary>
        /// Рыночная стоимость.
        /// </summary>
        public double Рыночная_стоимость { get; set; }
    }
}
