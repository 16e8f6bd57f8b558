namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Рассмотривающая организация.
    /// </summary>
    public class РассмотревшаяОрганизация
    {
        /// <summary>
        /// Организация.
        /// </summary>
        public string Организация { get; set; }
        /// <summary>
        /// Дата.
        /// </summary>
        public string Дата { get; set; }
        /// <summary>
        /// Решение.
        /// </summary>
        public string Решение { get; set; }
    }
}
