/*
 * All five values, including ИНН and БИК, are strings, so leading zeros survive serialization.
 */
namespace OBVEVO.DataExchange.DatamartExport.Xml
{
    public class Информация_о_денежных_средствах
    {
        public string Тип { get; set; }

        public string Банк { get; set; }

        public string Банк_ИНН { get; set; }

        public string Банк_БИК { get; set; }

        public string Счет { get; set; }
    }
}
