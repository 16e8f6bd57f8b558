/*
 * One employee row; the dismissal order date is kept as text.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class Работник
    {
        public string ФИО { get; set; }
        public string Должность { get; set; }
        public string Дата_приказа_об_увольнении { get; set; }
    }
}
