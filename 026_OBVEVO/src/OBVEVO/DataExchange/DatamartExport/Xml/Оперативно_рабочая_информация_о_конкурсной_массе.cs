/*
 * Defines the XML root of the export: a schema string, an as-of date, and the Категория array that
 * carries the whole tree of data classes. The date is held internally as a nullable DateTime but
 * exposed to the serializer only as a string.
 */
namespace OBVEVO.DataExchange.DatamartExport.Xml
{
    using System.Xml.Serialization;

    [System.SerializableAttribute()]
    [XmlRoot("Оперативно_рабочая_информация_о_конкурсной_массе", Namespace = "myNamespace")]
    public class Оперативно_рабочая_информация_о_конкурсной_массе
    {
        private string схемаField;

        private System.Nullable<System.DateTime> информация_на_датуField;

        private Категория[] конкурсная_массаField;

        public string Схема
        {
            get { return this.схемаField; }
            set { this.схемаField = value; }
        }

        /// <summary>
        /// XmlSerializer sees only this string property and never the private nullable field. The
        /// text format and the handling of a missing date therefore both come from
        /// XMLModelDateHelper. On deserialization the setter runs and sends the text back through
        /// SetDate.
        /// </summary>
        public string Информация_на_дату
        {
            get
            {
                return OBVEVO.DataExchange.Xml.XMLModelDateHelper.GetDateString(this.информация_на_датуField);
            }
            set
            {
                this.информация_на_датуField = OBVEVO.DataExchange.Xml.XMLModelDateHelper.SetDate(value);
            }
        }

        public Категория[] Конкурсная_масса
        {
            get { return this.конкурсная_массаField; }
            set { this.конкурсная_массаField = value; }
        }
    }
}
