namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Привлеченное лицо.
    /// </summary>
    public class Привлечённое_лицо
    {
        /// <summary>
        /// Наименоание.
        /// </summary>
        public string Наименование { get; set; }
    }
}
