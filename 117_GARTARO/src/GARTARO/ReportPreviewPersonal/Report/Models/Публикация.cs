/*
 * Holds newspaper and ЕФРСБ publication details as preformatted strings, dates included, so
 * nothing here parses dates.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class Публикация
    {
        public string Название_газеты { get; set; }
        public string Номер_газеты { get; set; }
        public string Номер_объявления { get; set; }
        public string Дата_объявлениея { get; set; }
        public string Номер_публикации_ЕФРСБ{ get; set; }
        public string Дата_объявления_ЕФРСБ { get; set; }
    }
}
