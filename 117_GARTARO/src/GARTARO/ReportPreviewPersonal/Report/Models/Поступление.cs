/*
 * Дата and Сумма are strings; no parsing or arithmetic happens here.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class Поступление
    {
        public string Источник { get; set; }

        public string Дата { get; set; }

        public string Сумма { get; set; }
    }
}
