/*
 * Maps Latin property names through XmlElement to Cyrillic element names. The attribute strings,
 * not the property names, define the output. Every property is a string, so any formatting has to
 * happen before assignment.
 */
using System.Xml.Serialization;

namespace OBVEVO.DataExchange.DatamartExport.Xml
{
    public class Дополнительная_информация_недвижимость
    {
        [XmlElement("Кадастровый_номер")]
        public string KadastrNumber { get; set; }

        [XmlElement("Назначение")]
        public string Appointment { get; set; }

        /// <summary>
        /// The area is a string rather than a number, so the XML carries the assigned text without
        /// numeric formatting.
        /// </summary>
        [XmlElement("Площадь")]
        public string SquareObject { get; set; }

        [XmlElement("Адрес")]
        public string Address { get; set; }

        [XmlElement("Вид_права")]
        public string VidRight { get; set; }

        /// <summary>
        /// Both registration dates are strings, so no DateTime conversion or culture formatting
        /// applies here.
        /// </summary>
        [XmlElement("Дата_гос_регистрации")]
        public string DateGosReg { get; set; }

        [XmlElement("Номер_гос_регистрации")]
        public string NumberGosReg { get; set; }

        [XmlElement("Основание_гос_регистрации")]
        public string FoundationGosReg { get; set; }

        [XmlElement("Дата_гос_регистрации_прекращения_права")]
        public string DateTerminationRight { get; set; }

        [XmlElement("Ограничения_права")]
        public string RestrictionRight { get; set; }
    }
}
