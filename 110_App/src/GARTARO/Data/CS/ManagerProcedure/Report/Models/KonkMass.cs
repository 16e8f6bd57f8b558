namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Конкурсная_масса.
    /// </summary>
    public class КонкурснаяМасса
    {
        /// <summary>
        /// Внеоборотные активы.
        /// </summary>
        public Активы Внеоборотные_активы { get; set; }

        /// <summary>
        /// Оборотные активы.
        /// </summary>
        public Активы Оборотные_активы { get; set; }

        /// <summary>
        /// Итоговая стоимость.
        /// </summary>
        public СведенияОСтоимости Итоговая_стоимость { get; set; } 

        /// <summary>
        /// Итоговая стоимость в залоге.
        /// </summary>
        public СведенияОСтоимости Итоговая_стоимость_в_залоге { get; set; }
    }
}
