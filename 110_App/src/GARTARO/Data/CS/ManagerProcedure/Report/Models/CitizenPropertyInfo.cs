namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Свевдения о стоимости объекта ИГ.
    /// </summary>
    public class СведенияОСтоимостиИГ
    {
        /// <summary>
        /// Валюта.
        /// </summary>
        public string Валюта { get; set; }

        /// <summary>
        /// Объекты включенные в ИГ.
        /// </summary>
        public СтоимостьОбъектаИГ Включается { get; set; }
        /// <summary>
        /// Исключаемые из ИГ объекты.
        /// </summary>
        public СтоимостьОбъектаИГ Исключается { get; set; }
    }
}
