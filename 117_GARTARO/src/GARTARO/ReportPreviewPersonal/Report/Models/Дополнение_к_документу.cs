/*
 * Single-string data holder; ПриложенныйДокумент keeps a list of these.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class Дополнение_к_документу
    {
        public string Наименование { get; set; }
    }
}
