/*
 * Same fields as Категория_объектов_КМ without the nested list, so nesting stops here.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class Подкатегория_объектов_КМ
    {
        public string Наименование_категории { get; set; }

        public СведенияОСтоимости Стоимость_в_группе_КМ { get; set; }

        public int Номер_в_отчете { get; set; }
    }
}
