/*
 * Four string properties with no XmlElement attributes, so elements carry the property names
 * verbatim.
 */
namespace OBVEVO.DataExchange.DatamartExport.Xml
{
    public class Дебитор
    {
        public string Наименование { get; set; }

        public string Адрес { get; set; }

        public string ИНН { get; set; }

        public string ОГРН { get; set; }
    }
}
