/*
 * Expense rows plus an Итого string that nothing here computes from them.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class РасходыНаПроцедуру
    {
        public Расход[] Расходы { get; set; }
        public string Итого { get; set; }

    }
}
