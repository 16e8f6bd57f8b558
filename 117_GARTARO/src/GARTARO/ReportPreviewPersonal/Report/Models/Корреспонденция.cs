/*
 * Pairs the Исходящие and Входящие lists; neither list is initialised here.
 */
using System.Collections.Generic;

namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class Корреспонденция
    {
        public List<Исходящее> Исходящие { get; set; }

        public List<Входящее> Входящие { get; set; }
    }
}
