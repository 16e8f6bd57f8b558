/*
 * Holds the same four values as Мера under unseparated names; no conversion between the two exists
 * here.
 */
using System;

namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class МераМодель
    {
        public string ВидМеры { get; set; }

        public string ПринятаяМера { get; set; }

        public DateTime? ДатаПринятойМеры { get; set; }

        public string Результат { get; set; }
    }
}
