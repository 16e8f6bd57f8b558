/*
 * Pairs an event date with report text, both kept as plain strings, so the date is stored as
 * entered and is never parsed or checked.
 */
namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    public class ОтчетПоМероприятию
    {
        private string eventDate;
        private string report;
        public string Дата_Мероприятия
        {
            get => eventDate;
            set => eventDate = value;
        }
        public string Отчет
        {
            get => report;
            set => report = value;
        }
    }
}
