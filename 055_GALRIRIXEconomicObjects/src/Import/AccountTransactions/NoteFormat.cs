/*
 * Text parser with id 'n' that appends to Note. An empty note takes the text as is; otherwise the
 * trimmed old note and the new text are joined by a line holding a dash, so "a" plus "b" becomes
 * "a\r\n-\r\nb".
 */
using System;
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
    public class NoteFormat : TextParser
    {
        public NoteFormat() : base('n', "Примечания", "AccountTransaction") { }

        protected override void ApplyValue(string txt, IEconomicItem em)
        {
            ((INoteable)em).Note = ((INoteable)em).Note == "" ? txt : string.Format("{0}\r\n-\r\n{1}", ((INoteable)em).Note.Trim(), txt);
        }
    }
}
