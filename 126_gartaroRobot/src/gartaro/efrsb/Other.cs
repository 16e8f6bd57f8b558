/*
 * Holds a single free-text value in its Text field.
 */
using System.Xml.Serialization;

namespace gartaro.efrsb
{
    public class Other
    {
        public string Text;
    }
}
