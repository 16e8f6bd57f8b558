namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Отчет по мероприятию.
    /// </summary>
    public class ОтчетПоМероприятию
    {
        /// <summary>
        /// Дата Мероприятия.
        /// </summary>
        public string Дата_Мероприятия { get; set; }

        /// <summary>
        /// Отчет.
        /// </summary>
        public string Отчет { get; set; }
    }
}
