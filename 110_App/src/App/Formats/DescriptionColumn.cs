/*
 * Text column parser built with 'c' that passes the value to SetReference; the target must be an
 * EntityHandle.
 */
using App.Adapters2;
using App.Import2;
using App.Processing;
using App.Resources;

namespace App.Formats
{
    public class DescriptionColumn : StringFieldParser
    {
        public DescriptionColumn() : base('c', StringTable.avc(), StringTable.tM())
        {
        }

        protected override void ApplyText(string aa, ITypeProvider ab)
        {
            EntityHandle ac = (EntityHandle)ab;
            ac.SetReference(aa);
        }
    }
}
