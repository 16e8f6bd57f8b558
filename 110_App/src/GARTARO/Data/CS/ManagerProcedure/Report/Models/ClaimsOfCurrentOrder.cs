namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Текущее требование.
    /// </summary>
    public class ТекущееТребование
    {
        /// <summary>
        /// Номер требования.
        /// </summary>
        public string Номер_требования { get; set; }

        /// <summary>
        /// Наименование кредитора.
        /// </summary>
        public string Наименование_кредитора { get; set; }

        /// <summary>
        /// Назначение требования.
        /// </summary>
        public string Назначение { get; set; }

        /// <summary>
        /// Основание возникновения требования.
        /// </summary>
        public string Основание_возникновения { get; set; }

        /// <summary>
        /// Сумма требования.
        /// </summary>
        public string Сумма { get; set; }

        /// <summary>
        /// Сумма погашенного требования.
        /// </summary>
        public string Погашено { get; set; }

        /// <summary>
        /// Непогашенный остаток.
        /// </summary>
        public string Непогашенный_остаток { get; set; }

        /// <summary>
        /// Процедура.
        /// </summary>
        public string Процедура { get; set; }
    }
}
