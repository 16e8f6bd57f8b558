/*
 * Pairs a notification date with separate arrays of working and dismissed Работник rows.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class Работники
    {
        public string Дата_уведомления { get; set; }
        public Работник [] Работающие { get; set; }
        public Работник [] Уволенные { get; set; }
    }
}
