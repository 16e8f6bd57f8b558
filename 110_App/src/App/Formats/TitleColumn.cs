/*
 * Text column parser built with 'x' that passes the value to SetNotes; the target must implement
 * IAddressWriter.
 */
using App.Adapters2;
using App.Import2;
using App.Processing;
using App.Resources;

namespace App.Formats
{
    public class TitleColumn : StringFieldParser
    {
        public TitleColumn() : base('x', StringTable.Bey(), StringTable.Eyk())
        {
        }

        protected override void ApplyText(string aa, ITypeProvider ab)
        {
            IAddressWriter ac = (IAddressWriter)ab;
            ac.SetNotes(aa);
        }
    }
}
