namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Субсидиарка.
    /// </summary>
    public class Субсидиарка
    {
        /// <summary>
        /// Номер.
        /// </summary>
        public int Номер { get; set; }
        /// <summary>
        /// Привлеченные лица.
        /// </summary>
        public Привлечённое_лицо[] Привлечённые_лица { get; set; }
        /// <summary>
        /// Дата требований.
        /// </summary>
        public string Дата_требований { get; set; }
        /// <summary>
        /// Сумма требований.
        /// </summary>
        public string Сумма_требований { get; set; }
        /// <summary>
        /// Результат.
        /// </summary>
        public string Результат { get; set; }
    }
}
