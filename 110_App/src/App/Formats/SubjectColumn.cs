/*
 * Text column parser built with 'b' that passes the value to ReplaceCode; the target must be an
 * EntityHandle.
 */
using App.Adapters2;
using App.Import2;
using App.Processing;
using App.Resources;

namespace App.Formats
{
    public class SubjectColumn : StringFieldParser
    {
        public SubjectColumn() : base('b', StringTable.EyN(), StringTable.tM())
        {
        }

        protected override void ApplyText(string aa, ITypeProvider ab)
        {
            EntityHandle ac = (EntityHandle)ab;
            ac.ReplaceCode(aa);
        }
    }
}
