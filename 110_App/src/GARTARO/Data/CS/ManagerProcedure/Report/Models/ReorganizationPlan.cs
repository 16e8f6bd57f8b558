namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// План реструктуризации.
    /// </summary>
    public class ПланРеструктуризации
    {
        /// <summary>
        /// Список требований.
        /// </summary >
        public Требование[] Список_требований { get; set; }
        /// <summary>
        /// План утвержден.
        /// </summary>
        public bool План_утвержден { get; set; }
    }
}
