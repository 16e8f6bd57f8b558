/*
 * XML-serialisable record of a name and two identifier strings; the C# properties OGRN and INN are
 * mapped to the elements ОГРН and ИНН. XmlSerializer calls the ShouldSerializeOGRN and
 * ShouldSerializeINN pair before writing each identifier, so blank identifiers are left out of the
 * output instead of being written as empty elements.
 */
namespace OBVEVO.DataExchange.Xml
{
    using System.Xml.Serialization;

    [System.SerializableAttribute()]
    public class Должник_Тип
    {

        private string наименованиеField;

        private string оГРНField;

        private string иННField;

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
        /// Null, empty and spaces-only values are skipped: "123" is written, while "   " trims to
        /// empty and is omitted. Only the space character is trimmed, so a tab-only value is still
        /// written.
        /// </summary>
        public bool ShouldSerializeOGRN()
        {
            if (OGRN == null) return false;
            return (OGRN.Trim(' ') != string.Empty);
        }

        public bool ShouldSerializeINN()
        {
            if (INN == null) return false;
            return (INN.Trim(' ') != string.Empty);
        }   
    }

}
