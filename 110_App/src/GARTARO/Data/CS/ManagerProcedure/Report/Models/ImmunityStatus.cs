namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Иждивенец.
    /// </summary>
    public class Иждивенец
    {
        /// <summary>
        /// ФИО иждивенца.
        /// </summary>
        public string Имя { get; set; }
        
        /// <summary>
        /// Дата рождения.
        /// </summary>
        public string Дата_рождения { get; set; }

        /// <summary>
        /// Прожиточный минимум выплачивается?
        /// </summary>
        public bool Прожиточный_минимум_выплачивается { get; set; }
        /// <summary>
        /// Основание не выплаты.
        /// </summary>
        public string Основание_не_выплаты_прожиточного_минимума { get; set; }
    }
}
