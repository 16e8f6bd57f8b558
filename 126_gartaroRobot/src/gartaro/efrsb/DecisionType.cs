using System.Xml;
using System.Xml.Serialization;

namespace gartaro.efrsb
{
    /// <summary>
    /// Both values are read from XML attributes rather than child elements.
    /// </summary>
    public class DecisionType
    {
        // Идентификатор типа решения суда
        [XmlAttribute]
        public string Id;
        // Наименование типа решения суда
        [XmlAttribute]
        public string Name;
    }
}
