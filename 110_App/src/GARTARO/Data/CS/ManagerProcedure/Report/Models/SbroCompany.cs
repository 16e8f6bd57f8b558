namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Сведения о СРО.
    /// </summary>
    public class СРО
    {
        /// <summary>
        /// Краткое наименование организации.
        /// </summary>
        public string Название { get; set; }

        /// <summary>
        /// Адрес.
        /// </summary>
        public string Адрес { get; set; }

        /// <summary>
        /// ИНН.
        /// </summary>
        public string ИНН { get; set; }

        /// <summary>
        /// Регистрационный номер в реестре.
        /// </summary>
        public string ЕГРСРОАУ { get; set; }
    }
}
