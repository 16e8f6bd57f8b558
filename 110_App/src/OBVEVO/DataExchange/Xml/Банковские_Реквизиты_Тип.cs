using System.Xml.Serialization;

namespace OBVEVO.DataExchange.Xml
{
    /// <summary>
    /// Банковские реквизиты
    /// </summary>
    public class Банковские_Реквизиты_Тип
    {
        /// <summary>
        /// банк
        /// </summary>
        [XmlElement]
        public Банк Банк { get; set; }

        /// <summary>
        /// Номер_счёта
        /// </summary>
        [XmlElement(ElementName = "Номер_счёта")]
        public string AccountNumber { get; set; }

        /// <summary>
        /// Контроль видимости поля: Номер_счёта
        /// </summary>
        public bool ShouldSerializeAccountNumber()
        {
            // An empty account number is not written; the bank element itself is still written.
            return !string.IsNullOrEmpty(this.AccountNumber);
        }
        
    }
}
