using System.Xml.Serialization;

namespace OBVEVO.DataExchange.Xml
{
    /// <summary>
    /// Данные о банковских реквизитах кредитора
    /// </summary>
    public class Банковские_Реквизиты_Тип
    {
        /// <summary>
        /// Банк
        /// </summary>
        [XmlElement]
        public Банк Банк { get; set; }

        /// <summary>
        /// Номер счета кредитора
        /// </summary>
        [XmlElement("Номер_счёта")]
        public string AccountNumber { get; set; }

        /// <summary>
        /// An empty or null account number leaves the element out instead of writing an empty one.
        /// </summary>
        public bool ShouldSerializeAccountNumber()
        {
            return !string.IsNullOrEmpty(AccountNumber);
        }
    }
}
