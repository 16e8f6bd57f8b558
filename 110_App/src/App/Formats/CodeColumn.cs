/*
 * Text column parser built with 't' that passes the value to SetMemo; the target must be an
 * EntityHandle.
 */
using App.Adapters2;
using App.Import2;
using App.Processing;
using App.Resources;


namespace App.Formats
{
    public class CodeColumn : StringFieldParser
    {
        public CodeColumn() : base('t', StringTable.CvC(), StringTable.tM())
        {
        }

        protected override void ApplyText(string aa, ITypeProvider ab)
        {
            EntityHandle ac = (EntityHandle)ab;
            ac.SetMemo(aa);
        }
    }
}
