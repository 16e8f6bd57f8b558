namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Публикация.
    /// </summary>
    public class Публикация
    {
        /// <summary>
        /// Название газеты.
        /// </summary>
        public string Название_газеты { get; set; }
        /// <summary>
        /// Номер газеты.
        /// </summary>
        public string Номер_газеты { get; set; }
        /// <summary>
        /// Номер объявления.
        /// </summary>
        public string Номер_объявления { get; set; }
        /// <summary>
        /// Дата объявления.
        /// </summary>
        public string Дата_объявлениея { get; set; }
        /// <summary>
        /// Номер публикации ЕФРСБ.
        /// </summary>
        public string Номер_публикации_ЕФРСБ { get; set; }
        /// <summary>
        /// Дата объявления ЕФРСБ.
        /// </summary>
        public string Дата_объявления_ЕФРСБ { get; set; }
    }
}
