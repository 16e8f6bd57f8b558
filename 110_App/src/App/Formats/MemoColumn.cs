/*
 * Text column parser built with 'm' that passes the value to SetNotes; the target must be an
 * EntityHandle.
 */
using App.Adapters2;
using App.Import2;
using App.Processing;
using App.Resources;

namespace App.Formats
{
    public class MemoColumn : StringFieldParser
    {
        public MemoColumn() : base('m', StringTable.Eyn(), StringTable.tM())
        {
        }

        protected override void ApplyText(string aa, ITypeProvider ab)
        {
            EntityHandle ac = (EntityHandle)ab;
            ac.SetNotes(aa);
        }
    }
}
