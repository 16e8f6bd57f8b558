namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Сведения о стоимости.
    /// </summary>
    public class СведенияОСтоимости
    {
        /// <summary>
        /// Объекты включенные в КМ.
        /// </summary>
        public СтоимостьОбъекта Включается { get; set; }
        /// <summary>
        /// Объекты не включенные в КМ.
        /// </summary>
        public СтоимостьОбъекта Исключается { get; set; }

    }
}
