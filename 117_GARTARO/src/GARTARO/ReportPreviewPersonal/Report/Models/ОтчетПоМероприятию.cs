/*
 * Pairs a date, held as a string, with free text.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class ОтчетПоМероприятию
    {
        public string Дата_Мероприятия { get; set; }

        public string Отчет { get; set; }
    }
}
