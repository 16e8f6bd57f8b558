/*
 * Text column parser built with 'a' that passes the value to SetPayee; the target must be an
 * EntityHandle.
 */
using App.Adapters2;
using App.Import2;
using App.Processing;
using App.Resources;

namespace App.Formats
{
    public class CategoryColumn : StringFieldParser
    {
        public CategoryColumn() : base('a', StringTable.dDI(), StringTable.tM())
        {
        }

        protected override void ApplyText(string aa, ITypeProvider ab)
        {
            EntityHandle ac = (EntityHandle)ab;
            ac.SetPayee(aa);
        }
    }
}
