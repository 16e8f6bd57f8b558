/*
 * Three string properties. Дата_документа is text rather than DateTime, so no date formatting
 * occurs.
 */
namespace OBVEVO.DataExchange.DatamartExport.Xml
{
    public class Основание
    {
        public string Вид_документа { get; set; }

        public string Номер_документа { get; set; }

        public string Дата_документа { get; set; }
    }
}
