/*
 * XML-serialisable person-name record with the string elements Имя, Фамилия and Отчество;
 * Организация_Тип nests it as Руководитель. Each property is a plain pass-through to its field,
 * with no validation and no ShouldSerialize check. Null parts are therefore left to
 * XmlSerializer's default omission, and empty strings are written as empty elements.
 */
namespace OBVEVO.DataExchange.Xml
{
    using System.Xml.Serialization;

    [System.SerializableAttribute()]
    public class Руководитель_Организации_Тип
    {

        private string имяField;

        private string фамилияField;

        private string отчествоField;

        [System.Xml.Serialization.XmlElementAttribute()]
        public string Имя
        {
            get
            {
                return this.имяField;
            }
            set
            {
                this.имяField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute()]
        public string Фамилия
        {
            get
            {
                return this.фамилияField;
            }
            set
            {
                this.фамилияField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute()]
        public string Отчество
        {
            get
            {
                return this.отчествоField;
            }
            set
            {
                this.отчествоField = value;
            }
        }
    }
}
