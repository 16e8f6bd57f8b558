namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Стоимость объекта ИГ.
    /// </summary>
    public class СтоимостьОбъектаИГ
    {
        /// <summary>
        /// Стоимость по данным АУ.
        /// </summary>
        public double Стоимость_от_АУ { get; set; }

        /// <summary>
        /// Стоимость по данным оценщика.
        /// </summary>
        public double Стоимость_от_оценщика { get; set; }
    }
}
