/*
 * Wraps a single text value in a property backed by a private field.
 */
namespace Interop.Mimelio.efrsb
{

    public class Other
    {
        private string text;

        public string Text
        {
            get { return text; }
            set { text = value; }
        }
    }
}
