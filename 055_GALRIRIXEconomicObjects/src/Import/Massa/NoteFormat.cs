/*
 * Text parser with id 'n' that appends to Note. An empty note takes the text as is; otherwise the
 * trimmed old note and the new text are joined by a line holding a dash.
 */
using System;
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Objects.Import.Massa
{
    //Примечания
    public class NoteFormat : TextParser
    {
        public NoteFormat() : base('n', "Примечания", "Massa") { }

        protected override void ApplyValue(string txt, IEconomicItem em)
        {
            ((INoteable)em).Note = ((INoteable)em).Note == "" ? txt : string.Format("{0}\r\n-\r\n{1}", ((INoteable)em).Note.Trim(), txt);
        }
    }
}
