/*
 * Row factory for summary reports. It supplies a SummaryColumnRegistry lookup created on first
 * use, creates SummaryRowBuilder rows while ignoring the optional item array, and reports the
 * primary column as not visible.
 */
using App.Import2;

namespace App.Forms3
{
    public class SummaryRowFactory : PagedGridPanel
    {
        private IComponentLookup lookup;

        protected override IComponentLookup FallbackHost()
        {
            if (this.lookup == null)
            {
                this.lookup = new SummaryColumnRegistry();
            }
            return (this.lookup);
        }

        protected override ReportRow CreateItem(Document2 aa, System.Data.DataRow ab, int[] ac, int ad, string ae, object[] af = null)
        {
            SummaryRowBuilder oInfo = new SummaryRowBuilder(aa, ab, ac, ad, ae);
            return oInfo;
        }

        protected override bool IsPrimaryColumnVisible()
        {
            return false;
        }
    }
}
