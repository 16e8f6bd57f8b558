/*
 * Holds one string fixed at construction; FillPlaceholder uses it as the path of a file to insert.
 */
namespace App.Appointments
{
    public class TextContent
    {
        private string text;

        public string Text
        {
            get { return text; }
            private set { text = value; }
        }

        public TextContent(string text)
        {
            Text = text;
        }
    }
}
