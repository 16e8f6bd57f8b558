/*
 * Every field is a string, including Дата_учета and Мощность, so dates and numbers reach the XML
 * exactly as assigned.
 */
namespace OBVEVO.DataExchange.DatamartExport.Xml
{
    public class Информация_о_транспортном_средстве
    {
        public string Дата_учета { get; set; }

        public string Цвет { get; set; }

        public string Гамма { get; set; }

        public string Номер_двигателя { get; set; }

        public string Номер_кузова { get; set; }

        public string Номер_шасси { get; set; }

        public string Номер_ПТС { get; set; }

        public string Номер_свидетельства { get; set; }

        public string Мощность { get; set; }

        /// <summary>
        /// This is the only Latin-named property here, and XmlSerializer uses that name verbatim.
        /// </summary>
        public string VIN { get; set; }
    }
}
