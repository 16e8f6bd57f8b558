/*
 * Note parser with id 'n'. An empty note takes the cell text; otherwise the trimmed old note, a
 * line holding "-", and the new text are joined.
 */
using System;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
    public class NoteFormat : TextParser
    {
        public NoteFormat() : base('n', "Примечания", OutType.Massa) { }
        protected override void ApplyValue(string txt, IEconomicItem em)
        {
            ((INoteable)em).Note = (((INoteable)em).Note == "") ? txt : string.Format("{0}\r\n-\r\n{1}", ((INoteable)em).Note.Trim(), txt);
            
        }
    }   
}
