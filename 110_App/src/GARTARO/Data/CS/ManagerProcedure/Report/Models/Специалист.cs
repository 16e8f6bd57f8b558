namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Специалист.
    /// </summary>
    public class Специалист
    {
        /// <summary>
        /// Тип.
        /// </summary>
        public string Тип { get; set; }
        /// <summary>
        /// ФИО.
        /// </summary>
        public string Наименование { get; set; }
        /// <summary>
        /// ИНН.
        /// </summary>
        public string ИНН { get; set; }
        /// <summary>
        /// Аккредитация.
        /// </summary>
        public string Аккредитация { get; set; }
        /// <summary>
        /// Характер услуг.
        /// </summary>
        public string Характер_услуг { get; set; }
        /// <summary>
        /// Договор.
        /// </summary>
        public ДоговорСпециалиста Договор { get; set; }
        /// <summary>
        /// Оплата.
        /// </summary>
        public ПлатежнаяИнформация Оплата { get; set; }
        /// <summary>
        /// Вид расходов.
        /// </summary>
        public string Вид_расходов { get; set; }
    }
}
