/*
 * Serializable bank details. XmlSerializer calls the ShouldSerialize methods, so БИК and Кор.счёт
 * are omitted when null or empty, while Наименование has no such method and is written whenever it
 * is non-null.
 */
using System.Xml.Serialization;

namespace OBVEVO.DataExchange.Xml
{
    public class Банк
    {
        /// <summary>
        /// Наименование банка
        /// </summary>
        [XmlElement]
        public string Наименование { get; set; }

        /// <summary>
        /// Корр счет банка
        /// </summary>
        [XmlElement("Кор.счёт")]
        public string KorAccountNumber { get; set; }

        /// <summary>
        /// Бик банка
        /// </summary>
        [XmlElement("БИК")]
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
