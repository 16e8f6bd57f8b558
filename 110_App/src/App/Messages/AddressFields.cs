/*
 * Holds up to four address lines plus a number and a note, and joins the non-blank lines into a
 * single text.
 */
using App.Resources;
using System.Text;

namespace App.Messages
{
    public class AddressFields
    {
        public string Line1 { get; set; }

        public string Line2 { get; set; }

        public string Line3 { get; set; }

        public string Line4 { get; set; }

        public int? Number { get; set; }

        public string Note { get; set; }

        /// <summary>
        /// Joins Line1 to Line4 in order, trimmed, with the StringTable.LocalText487 separator only
        /// between kept parts; Number and Note are not included. Example: " A ", null, "B", ""
        /// gives "A", separator, "B".
        /// </summary>
        public string ToText
        {
            get
            {
                var builder = new StringBuilder();
                AppendPart(Line1, builder);
                AppendPart(Line2, builder);
                AppendPart(Line3, builder);
                AppendPart(Line4, builder);
                return builder.ToString();
            }
        }

        private void AppendPart(string part, StringBuilder builder)
        {
            // Null, empty and whitespace-only parts are skipped entirely.
            if (string.IsNullOrEmpty(part) || string.IsNullOrEmpty(part.Trim()))
            {
                return;
            }
            // A separator is added only when text is already present, so the result never starts
            // with one.
            if (builder.Length > 0)
            {
                builder.Append(StringTable.LocalText487());
            }
            builder.Append(part.Trim());
        }
    }
}
