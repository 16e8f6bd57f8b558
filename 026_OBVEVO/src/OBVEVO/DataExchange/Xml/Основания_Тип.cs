/*
 * XML-serialisable pair of a free-text element Текстом and a list of Основания_документ_Тип items.
 * It has no ShouldSerialize methods, so XmlSerializer's defaults handle null or empty values.
 */
namespace OBVEVO.DataExchange.Xml
{
    using System.Xml.Serialization;

    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(Основания_документ_Тип))]

    public class Основания_Тип
    {

        private string текстомField;

        private Основания_документ_Тип[] документыField;

        [System.Xml.Serialization.XmlElementAttribute()]
        public string Текстом
        {
            get
            {
                return this.текстомField;
            }
            set
            {
                this.текстомField = value;
            }
        }

        /// <summary>
        /// Serialised as a Документы wrapper holding one Документ element per array entry.
        /// </summary>
        [System.Xml.Serialization.XmlArrayAttribute("Документы")]
        [System.Xml.Serialization.XmlArrayItemAttribute("Документ")]
        public Основания_документ_Тип[] Документы
        {
            get
            {
                return this.документыField;
            }
            set
            {
                this.документыField = value;
            }
        }
    }
}
