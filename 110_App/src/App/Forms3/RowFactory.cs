/*
 * Row factory for PageReport. It supplies a ColumnTypeRegistry lookup, prepares asset-category
 * lookup items through RowBuilder.GetStateColor, and creates RowBuilder rows using whatever item
 * array it is given.
 */
using App.Import2;

namespace App.Forms3
{
    public class RowFactory : PagedGridPanel
    {
        private IComponentLookup lookup;

        protected override IComponentLookup FallbackHost()
        {
            // The registry is created on first use and reused for later calls.
            if (this.lookup == null)
            {
                this.lookup = new ColumnTypeRegistry();
            }
            return (this.lookup);
        }

        protected override object[] CreateItemArguments()
        {
            RowBuilder oInfo = new RowBuilder();
            return oInfo.GetStateColor();
        }

        protected override ReportRow CreateItem(Document2 aa, System.Data.DataRow ab, int[] ac, int ad, string ae, object[] af = null)
        {
            RowBuilder oInfo = new RowBuilder(aa, ab, ac, ad, ae, af);
            return oInfo;
        }

        protected override bool IsPrimaryColumnVisible()
        {
            return false;
        }
    }
}
