/*
 * Three plain text fields, Организация, Дата and Решение, with no parsing.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class РассмотревшаяОрганизация
    {
        public string Организация { get; set; }
        public string Дата { get; set; }
        public string Решение { get; set; }
    }
}
