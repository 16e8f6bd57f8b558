/*
 * One numbered expense row. Номер is an int, while the amount and dates are strings, so summing or
 * date sorting needs parsing.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class Расход
    {
        public int Номер { get; set; }
        public string Вид_расхода { get; set; }
        public string Цель_расхода { get; set; }
        public string Сумма { get; set; }
        public string Дата_расхода { get; set; }
        public string Дата_и_номер_протокола { get; set; }

    }
}
