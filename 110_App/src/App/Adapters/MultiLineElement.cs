/*
 * Turns a configuration value's text into an XML element named by the lowercased key, with one
 * child element for each piece of the text between matches of the StringTable.CachedString745()
 * string.
 */
using System.Xml;
using App.Elements;
using App.Resources;

namespace App.Adapters
{
    public sealed class MultiLineElement : ConfigElement
    {
        public MultiLineElement() {}

        public MultiLineElement(string key, object value) : base(key, value) {}

        public MultiLineElement(string key, object value, object owner) : base(key, value, owner) {}

        public override System.Xml.XmlElement ToXml(System.Xml.XmlDocument document)
        {
            XmlElement element = document.CreateElement(GetKey().ToLower());
            string text = GetData().ToString();
            XmlElement line = document.CreateElement(StringTable.aUN());
            int start = 0;
            // Each match closes the current line, and the search resumes two characters after the
            // match. For a match at index 3, the first line is text[0..3) and the next search
            // starts at 5. Text with no match yields one line, and empty text yields one empty
            // line.
            int index = text.IndexOf(StringTable.CachedString745(), 0);
            while (index != -1)
            {
                line.InnerText = text.Substring(start, index - start);
                element.AppendChild(line);
                line = document.CreateElement(StringTable.aUN());
                start = index + 2;
                index = text.IndexOf(StringTable.CachedString745(), start);
            }

            line.InnerText = text.Substring(start);
            element.AppendChild(line);
            return element;
        }
    }
}
