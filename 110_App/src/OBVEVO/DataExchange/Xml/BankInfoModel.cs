/*
 * Bank details of a creditor. The БИК and Кор.счёт elements are left out when their values are
 * null or empty. Наименование is written whenever it is set.
 */
using System.Xml.Serialization;

namespace OBVEVO.DataExchange.Xml
{
    public class Банк
    {
        [XmlElement]
        public string Наименование { get; set; }

        [XmlElement(ElementName = "Кор.счёт")]
        public string KorAccountNumber {  get; set; }

        [XmlElement(ElementName = "БИК")]
        public string Bik { get; set; }

        public bool ShouldSerializeBik()
        {
            return !string.IsNullOrEmpty(Bik);
        }

        public bool ShouldSerializeKorAccountNumber()
        {
            return !string.IsNullOrEmpty(KorAccountNumber);
        }
    }
}
