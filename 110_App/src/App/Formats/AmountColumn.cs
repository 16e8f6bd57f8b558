/*
 * Integer column parser built with 'z' that stores the parsed value as the target's count; the
 * target must implement IAddressWriter.
 */
using App.Adapters2;
using App.Import2;
using App.Processing;
using App.Resources;

namespace App.Formats
{
    public class AmountColumn : IntFieldParser
    {
        public AmountColumn() : base('z', StringTable.BiM(), StringTable.Eyk())
        {
        }

        protected override void ApplyInt(int aa, ITypeProvider ab)
        {
            IAddressWriter ac = (IAddressWriter)ab;
            ac.SetCount(aa);
        }
    }
}
