/*
 * XML-serialisable document reference with the elements Вид and Номер and a date. The date is kept
 * as a nullable DateTime and crosses the XML boundary only as a string, through
 * XMLModelDateHelper.
 */
namespace OBVEVO.DataExchange.Xml
{
    using System.Xml.Serialization;

    [System.SerializableAttribute()]
    public class Основания_документ_Тип
    {

        private string видField;

        private string номерField;

        /// <summary>
        /// The string property Дата is the serialised form of this field. Reading it formats
        /// through GetDateString and assigning it parses through SetDate, so the string a caller
        /// passes is not stored verbatim.
        /// </summary>
        private System.DateTime? датаField;

        [System.Xml.Serialization.XmlElementAttribute()]
        public string Вид
        {
            get
            {
                return this.видField;
            }
            set
            {
                this.видField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute()]
        public string Номер
        {
            get
            {
                return this.номерField;
            }
            set
            {
                this.номерField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute()]
        public string Дата
        {
            get
            {
                return XMLModelDateHelper.GetDateString(this.датаField);
            }
            set
            {
                this.датаField = XMLModelDateHelper.SetDate(value);
            }
        }
    }
}
