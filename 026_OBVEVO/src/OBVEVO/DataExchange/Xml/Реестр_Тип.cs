/*
 * XML-serialisable registry block holding three Реестр_документ_Тип entries, Внесено,
 * Внесено_за_реестр and Исключено, each with its own date and basis text. No entry is created by
 * default and there are no ShouldSerialize methods. Each entry therefore appears only once
 * assigned, since XmlSerializer leaves null child objects out.
 */
namespace OBVEVO.DataExchange.Xml
{
    using System.Xml.Serialization;

    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(Реестр_документ_Тип))]
    public class Реестр_Тип
    {

        /// <summary>
        /// All three fields share one type, so a single Реестр_документ_Тип instance assigned to
        /// two of them is written twice.
        /// </summary>
        private Реестр_документ_Тип внесеноField;

        private Реестр_документ_Тип внесено_за_реестрField;

        private Реестр_документ_Тип исключеноField;

        [System.Xml.Serialization.XmlElementAttribute()]
        public Реестр_документ_Тип Внесено
        {
            get
            {
                return this.внесеноField;
            }
            set
            {
                this.внесеноField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute()]
        public Реестр_документ_Тип Внесено_за_реестр
        {
            get
            {
                return this.внесено_за_реестрField;
            }
            set
            {
                this.внесено_за_реестрField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute()]
        public Реестр_документ_Тип Исключено
        {
            get
            {
                return this.исключеноField;
            }
            set
            {
                this.исключеноField = value;
            }
        }
    }

}
