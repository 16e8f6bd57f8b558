namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Продление.
    /// </summary>
    public class Продление
    {
        /// <summary>
        /// Дата судебного акта.
        /// </summary>
        public string Дата_судебного_акта { get; set; }

        /// <summary>
        /// Дата продления.
        /// </summary>
        public string Дата_продления { get; set; }
    }
}
