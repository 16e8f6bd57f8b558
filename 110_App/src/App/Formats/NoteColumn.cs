/*
 * Text parser built with 'n' that renames a ConfigTarget the same way LabelColumn does; only its
 * third StringTable constructor argument differs, and that argument is shared with AmountColumn
 * and TitleColumn.
 */
using System;

using App.Import2;
using App.Processing;
using App.Resources;

namespace App.Formats
{
    public class NoteColumn : StringFieldParser
    {
        public NoteColumn() : base('n', StringTable.dcz(), StringTable.Eyk())
        {
        }

        protected override void ApplyText(string aa, ITypeProvider ab)
        {
            App.Forms3.ConfigTarget ac = (App.Forms3.ConfigTarget)ab;
            ((INameHolder)ac).Name4(ac.Name3() == StringTable.ao() ? aa : string.Format(StringTable.dPp(), ac.Name3().Trim(), aa));
        }
    }
}
