/*
 * Receivable entries, with total and recovery amounts kept as strings that are not computed from
 * the array.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class СведенияОДебиторке
    {
        public ДебиторскаяЗадолженность[] Дебиторка { get; set; }
        public string Сумма_задолженности { get; set; }
        public string Размер_средств_от_взыскания { get; set; }
    }
}
