/*
 * Report form whose sheet is a SummaryReport, created with the form's settings and then loaded
 * from those same settings.
 */
using App.Adapters2;
using App.Core2;
using App.Formats2;
using App.Import2;

namespace App.Forms3
{
    public class SummaryReportFactory : ReportForm
    {
        public SummaryReportFactory(ReportSettings aa) : base(aa)
        {
        }

        protected override WizardPage CreateSheet()
        {
            SummaryReport ab = new SummaryReport(this.Report);
            ab.LoadFrom(this.Report);
            return ab;
        }
    }
}
