/*
 * Report form that copies the settings' target type into the static ColumnFormat.SinkType, where
 * RowBuilder reads it to create row records, and builds a PageReport as its sheet.
 */
using App.Adapters2;
using App.Core2;
using App.Formats2;
using App.Import2;

namespace App.Forms3
{
    public class ReportFactory : ReportForm
    {
        public ReportFactory(ReportSettings aa) : base(aa, false)
        {

            TypeReference zInfo = (aa as TypeReference);

            if (zInfo != null)
            {
                ColumnFormat.SinkType = zInfo.GetTargetType();
            }

            this.Initialize();
        }

        protected override WizardPage CreateSheet()
        {
            PageReport ab = new PageReport(this.Report);
            ab.CreateColumnFormat(this.Report);
            return ab;
        }
    }
}
