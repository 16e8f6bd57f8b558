/*
 * Data holder that nests Подкатегория_объектов_КМ items, which repeat its name, cost and number
 * properties but have no list.
 */
using System.Collections.Generic;
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class Категория_объектов_КМ
    {
        public string Наименование_категории { get; set; }

        public СведенияОСтоимости Стоимость_в_группе_КМ { get; set; }

        public int Номер_в_отчете { get; set; }

        public List<Подкатегория_объектов_КМ> Подкатегории_объектов_КМ { get; set; }
    }
}
