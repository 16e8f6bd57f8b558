/*
 * Data holder with the same shape as МераМодель; its date is nullable, unlike the string dates
 * elsewhere.
 */
using System;

namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class Мера
    {
        public string Вид_меры { get; set; }

        public string Принятая_мера { get; set; }

        public DateTime? Дата_принятой_меры { get; set; }

        public string Результат { get; set; }
    }
}
