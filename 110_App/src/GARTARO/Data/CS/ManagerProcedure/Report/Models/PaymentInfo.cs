namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Платежная информация.
    /// </summary>
    public class ПлатежнаяИнформация
    {
        /// <summary>
        /// Размер.
        /// </summary>
        public string Размер { get; set; }

        /// <summary>
        /// Вид начисления.
        /// </summary>
        public string Вид_начисления { get; set; }

        /// <summary>
        /// Источник.
        /// </summary>
        public string Источник { get; set; }

        /// <summary>
        /// Сведения об оплате.
        /// </summary>
        public string Сведения_об_оплате { get; set; }
    }
}
