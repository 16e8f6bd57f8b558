/*
 * Text column parser built with 'v' that passes the value to SetReceipt; the target must be an
 * EntityHandle.
 */
using App.Adapters2;
using App.Import2;
using App.Processing;
using App.Resources;

namespace App.Formats
{
    public class ValueColumn : StringFieldParser
    {
        public ValueColumn() : base('v', StringTable.EyO(), StringTable.tM())
        {
        }

        protected override void ApplyText(string aa, ITypeProvider ab)
        {
            EntityHandle ac = (EntityHandle)ab;
            ac.SetReceipt(aa);
        }
    }
}
