/*
 * Numeric parser built with 'j' that stores the absolute value as the entity amount, so -12.5 is
 * stored as 12.5. CreateCulture reports whether the text parses to a negative number, which
 * SummaryRowBuilder uses to choose the entry type.
 */
using System;

using App.Adapters2;
using App.Import2;
using App.Processing;
using App.Resources;

namespace App.Formats
{
    public class NegativeRateColumn : DoubleFieldParser
    {
        public NegativeRateColumn() : base('j', StringTable.Eym(), StringTable.tM())
        {
        }

        protected override void ApplyDouble(double aa, ITypeProvider ab)
        {
            EntityHandle ac = (EntityHandle)ab;
            ac.SetAmount(Math.Abs(aa));
        }

        public bool CreateCulture(string aa)
        {
            double ab = 0;
            bool ac = this.TryParse(aa, out ab);
            return (ac && ab < 0);
        }
    }
}
