/*
 * No XmlElement attributes are used, so XmlSerializer names each element after its property.
 */
namespace OBVEVO.DataExchange.DatamartExport.Xml
{
    public class Взыскание
    {
        public double Сумма_взыскания { get; set; }

        /// <summary>
        /// The date is a plain string, so it is written exactly as assigned.
        /// </summary>
        public string Дата_взыскания { get; set; }
    }
}
