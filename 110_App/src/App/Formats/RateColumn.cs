/*
 * Numeric parser built with 'i' that stores the parsed value unchanged as the entity amount.
 * CreateCulture only reports whether the text parses; in SummaryRowBuilder a true result can make
 * the row a CreditEntry.
 */
using App.Adapters2;
using App.Import2;
using App.Processing;
using App.Resources;

namespace App.Formats
{
    public class RateColumn : DoubleFieldParser
    {
        public RateColumn() : base('i', StringTable.ur(), StringTable.Eyl())
        {
        }

        protected override void ApplyDouble(double aa, ITypeProvider ab)
        {
            EntityHandle ac = (EntityHandle)ab;
            ac.SetAmount(aa);
        }

        public bool CreateCulture(string aa)
        {
            double ab = 0;
            bool ac = this.TryParse(aa, out ab);
            return (ac);
        }
    }
}
