/*
 * Holds four strings for one payment: amount, accrual type, source and payment details.
 */
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    public class ПлатежнаяИнформация
    {
        /// <summary>
        /// The amount is text rather than a number, so no arithmetic, rounding or format check
        /// happens here. Any parsing is left to whoever reads Размер.
        /// </summary>
        private string amount;
        private string accrualType;
        private string source;
        private string paymentDetails;
        public string Размер
        {
            get => amount;
            set => amount = value;
        }
        public string Вид_начисления
        {
            get => accrualType;
            set => accrualType = value;
        }
        public string Источник
        {
            get => source;
            set => source = value;
        }
        public string Сведения_об_оплате
        {
            get => paymentDetails;
            set => paymentDetails = value;
        }
    }
}
