/*
 * XML-serialisable organisation record with a name, an address, the identifiers OGRN and INN
 * mapped to the ОГРН and ИНН elements, and a nested Руководитель_Организации_Тип. Кредитор_Тип
 * uses it as its Организация element. Only the two identifiers have ShouldSerialize checks; name,
 * address and Руководитель follow XmlSerializer's default handling.
 */
namespace OBVEVO.DataExchange.Xml
{
    using System.Xml.Serialization;

    [System.SerializableAttribute()]
    public class Организация_Тип
    {

        private string наименованиеField;

        private string адресField;

        private string оГРНField;

        private string иННField;

        private Руководитель_Организации_Тип руководительField;

        [System.Xml.Serialization.XmlElementAttribute()]
        public string Наименование
        {
            get
            {
                return this.наименованиеField;
            }
            set
            {
                this.наименованиеField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute()]
        public string Адрес
        {
            get
            {
                return this.адресField;
            }
            set
            {
                this.адресField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("ОГРН")]
        public string OGRN
        {
            get
            {
                return this.оГРНField;
            }
            set
            {
                this.оГРНField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("ИНН")]
        public string INN
        {
            get
            {
                return this.иННField;
            }
            set
            {
                this.иННField = value;
            }
        }

        /// <summary>
        /// There is no ShouldSerialize companion, so a null Руководитель is omitted and a non-null
        /// one is always written in full.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute()]
        public Руководитель_Организации_Тип Руководитель
        {
            get
            {
                return this.руководительField;
            }
            set
            {
                this.руководительField = value;
            }
        }
        /// <summary>
        /// Null and spaces-only identifiers are omitted; for example, "  " trims to empty and
        /// returns false. Only the space character is trimmed, so other whitespace still counts as
        /// content.
        /// </summary>
        public bool ShouldSerializeINN()
        {
            if (INN == null) return false;
            return (INN.Trim(' ') != string.Empty);
        }
        public bool ShouldSerializeOGRN()
        {
            if (OGRN == null) return false;
            return (OGRN.Trim(' ') != string.Empty);
        }
        
    }

}
