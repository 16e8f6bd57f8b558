namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Реестродержатель.
    /// </summary>
    public class Реестродержатель
    {
        /// <summary>
        /// ФИО.
        /// </summary>
        public string ФИО { get; set; }
        /// <summary>
        /// Адрес.
        /// </summary>
        public string Адрес { get; set; }
        /// <summary>
        /// Договор.
        /// </summary>
        public string Наименование_договора { get; set; }
        /// <summary>
        /// Номер договора.
        /// </summary>
        public string Номер_договора { get; set; }
        /// <summary>
        /// Дата договора.
        /// </summary>
        public string Дата_договора { get; set; }
        /// <summary>
        /// Страхование ответственности реестродержателя.
        /// </summary>
        public Страхование Страхование { get; set; }

    }

    /// <summary>
    /// Страховщик.
    /// </summary>
    public class Страхование
    {
        /// <summary>
        /// Страховщик.
        /// </summary>
        public string Страховщик { get; set; }
        /// <summary>
        /// ИНН.
        /// </summary>
        public string ИНН { get; set; }
        /// <summary>
        /// Договор.
        /// </summary>
        public string Договор { get; set; }
    }
}
