/*
 * Data holder with an int order number, a name and a list of Дополнение_к_документу, left null
 * until assigned.
 */
using System.Collections.Generic;

namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class ПриложенныйДокумент
    {
        public int Номер_по_порядку { get; set; }

        public string Наименование { get; set; }

        public List<Дополнение_к_документу> Дополнения_к_документу { get; set; }
    }
}
