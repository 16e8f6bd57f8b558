/*
 * Groups two Активы values and two СведенияОСтоимости totals; nothing here computes the totals
 * from the parts.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class КонкурснаяМасса
    {
        public Активы Внеоборотные_активы { get; set; }
        public Активы Оборотные_активы { get; set; }
        public СведенияОСтоимости Итоговая_стоимость { get; set; }
        public СведенияОСтоимости Итоговая_стоимость_в_залоге { get; set; }
    }

}
