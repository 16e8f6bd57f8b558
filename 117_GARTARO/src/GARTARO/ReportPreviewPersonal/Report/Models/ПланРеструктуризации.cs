/*
 * Data holder whose three string properties are initialised, so they are non-null after
 * construction, while the Measure array Список_мер starts null.
 */
using OBVEVO.Domain.ManagerReportPreview.RestructuringPlan;

namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class ПланРеструктуризации
    {
        public Measure[] Список_мер { get; set; }

        public string Дата_утверждения { get; set; } = string.Empty;

        public string Иная_информация { get; set; } = string.Empty;

        public string Суд_родительный { get; set; } = string.Empty;
    }
}
