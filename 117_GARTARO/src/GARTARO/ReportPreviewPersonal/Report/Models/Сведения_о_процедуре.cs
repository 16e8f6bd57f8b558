/*
 * Holds one block per procedure type. Any of them may be null, and nothing here enforces which one
 * is set.
 */
using GARTARO.ReportPreviewPersonal.Report.Models;

namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class Сведения_о_процедуре
    {
        public ПроцедураРД Процедура_РД { get; set; }
        public ПроцедураРИ Процедура_РИ { get; set; }
        public ПроцедураУД Процедура_УД { get; set; }

    }
}
