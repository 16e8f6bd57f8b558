/*
 * Combines a Финанализ and a СведенияОСубсидиарке, both also used by other procedure classes.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class ПроцедураН
    {
        public Финанализ Финанализ { get; set; }

        public СведенияОСубсидиарке Сведения_о_субсидиарке { get; set; }
    }
}
