namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Сведения о судебном деле.
    /// </summary>
    public class СудебноеДело
    {
        /// <summary>
        /// Инфорамция о суде.
        /// </summary>
        public string Суд { get; set; }
        /// <summary>
        /// Номер судебного дела.
        /// </summary>
        public string Номер { get; set; }
        /// <summary>
        /// Даты судебного дела.
        /// </summary>
        public ДатыСудебногоДела Даты { get; set; }
        /// <summary>
        /// Осова вынесения определения об уществлении правосудия.
        /// </summary>
        public string Основание { get; set; }
        /// <summary>
        /// Осова вынесения определения об уществлении правосудия  в Род. падеж.
        /// </summary>
        public string ОснованиеРод { get; set; }
    }
}
