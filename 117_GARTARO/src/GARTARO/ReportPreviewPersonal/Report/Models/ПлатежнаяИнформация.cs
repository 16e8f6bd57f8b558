/*
 * Four string values; Размер is text, so no amount is parsed or summed here.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class ПлатежнаяИнформация
    {
        public string Размер { get; set; }

        public string Вид_начисления { get; set; }

        public string Источник { get; set; }

        public string Сведения_об_оплате { get; set; }
    }
}
