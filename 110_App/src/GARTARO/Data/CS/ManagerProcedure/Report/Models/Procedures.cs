namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Сведения о процедуре.
    /// </summary>
    public class Сведения_о_процедуре
    {
        /// <summary>
        /// Сведения о процедуре наблюдения
        /// </summary>
        public ПроцедураН Процедура_Н { get; set; }
        /// <summary>
        /// Сведения о процедуре конкурсного производства
        /// </summary>
        public ПроцедураКП Процедура_КП { get; set; }
        /// <summary>
        /// Сведения о процедуре реструктуризации долгов
        /// </summary>
        public ПроцедураРД Процедура_РД { get; set; }
        /// <summary>
        /// Сведения о процедуре реализации имущества
        /// </summary>
        public ПроцедураРИ Процедура_РИ { get; set; }
        /// <summary>
        /// Сведения о процедуре внешнего управления
        /// </summary>
        public ПроцедураВУ Процедура_ВУ { get; set; }
        /// <summary>
        /// Сведения о процедуре ОД
        /// </summary>
        public ПроцедураОД Процедура_ОД { get; set; }
        /// <summary>
        /// Сведения о процедуре УД
        /// </summary>
        public ПроцедураУД Процедура_УД { get; set; }
    }
}
