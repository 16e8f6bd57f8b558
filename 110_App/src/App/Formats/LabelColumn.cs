/*
 * Text parser built with 'n' that renames a ConfigTarget. If its current name equals a StringTable
 * constant, the value becomes the name; otherwise the new name combines the trimmed current name
 * with the value.
 */
using System;

using App.Import2;
using App.Processing;
using App.Resources;

namespace App.Formats
{
    public class LabelColumn : StringFieldParser
    {
        public LabelColumn() : base('n', StringTable.dcz(), StringTable.tM())
        {
        }

        protected override void ApplyText(string aa, ITypeProvider ab)
        {
            App.Forms3.ConfigTarget ac = (App.Forms3.ConfigTarget)ab;
            ((INameHolder)ac).Name4(ac.Name3() == StringTable.ao() ? aa : string.Format(StringTable.dPp(), ac.Name3().Trim(), aa));
        }
    }
}
