/*
 * Holds extra real-estate details for the export: cadastral number, purpose, area, address and
 * registration data. Unlike the sibling models here, the C# properties have English-style names,
 * and [XmlElement] maps each back to a Cyrillic element name. As a result, the names a maintainer
 * sees in code differ from those in the XML. Every value, including area and dates, is a string,
 * so the serializer writes exactly the text supplied.
 */
using System.Diagnostics;
using System.Xml.Serialization;

namespace OBVEVO.CaseBook.DatamartExport.Xml
{
    public class Дополнительная_информация_недвижимость
    {
        /// <summary>
        /// Backing fields keep Cyrillic names and are hidden from the debugger; only the attributed
        /// properties below are serialized.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string кадастровый_номерField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string назначениеField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string площадьField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string адресField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string вид_праваField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string дата_гос_регField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string номер_гос_регField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string основание_гос_регField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string дата_гос_регистрации_прекращения_праваField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string ограничения_праваField;

        /// <summary>
        /// Renaming this property leaves the output unchanged, because the element name comes from
        /// the attribute, not from the property name.
        /// </summary>
        [XmlElement("Кадастровый_номер")]
        public string KadastrNumber
        {
            get
            {
                return this.кадастровый_номерField;
            }
            set
            {
                this.кадастровый_номерField = value;
            }
        }

        [XmlElement("Назначение")]
        public string Appointment
        {
            get
            {
                return this.назначениеField;
            }
            set
            {
                this.назначениеField = value;
            }
        }

        /// <summary>
        /// Area is text, so any units or comma decimal separator given by the caller pass through
        /// unchanged, with no numeric formatting.
        /// </summary>
        [XmlElement("Площадь")]
        public string SquareObject
        {
            get
            {
                return this.площадьField;
            }
            set
            {
                this.площадьField = value;
            }
        }

        [XmlElement("Адрес")]
        public string Address
        {
            get
            {
                return this.адресField;
            }
            set
            {
                this.адресField = value;
            }
        }

        [XmlElement("Вид_права")]
        public string VidRight
        {
            get
            {
                return this.вид_праваField;
            }
            set
            {
                this.вид_праваField = value;
            }
        }

        /// <summary>
        /// The element name spells out Дата_гос_регистрации although the backing field is
        /// дата_гос_рег; the attribute decides the XML name.
        /// </summary>
        [XmlElement("Дата_гос_регистрации")]
        public string DateGosReg
        {
            get
            {
                return this.дата_гос_регField;
            }
            set
            {
                this.дата_гос_регField = value;
            }
        }

        [XmlElement("Номер_гос_регистрации")]
        public string NumberGosReg
        {
            get
            {
                return this.номер_гос_регField;
            }
            set
            {
                this.номер_гос_регField = value;
            }
        }

        [XmlElement("Основание_гос_регистрации")]
        public string FoundationGosReg
        {
            get
            {
                return this.основание_гос_регField;
            }
            set
            {
                this.основание_гос_регField = value;
            }
        }

        /// <summary>
        /// A null value here produces no element at all, whereas an empty string produces an empty
        /// element.
        /// </summary>
        [XmlElement("Дата_гос_регистрации_прекращения_права")]
        public string DateTerminationRight
        {
            get
            {
                return this.дата_гос_регистрации_прекращения_праваField;
            }
            set
            {
                this.дата_гос_регистрации_прекращения_праваField = value;
            }
        }

        /// <summary>
        /// Free text, like the other registration fields; nothing here checks that it is consistent
        /// with Вид_права.
        /// </summary>
        [XmlElement("Ограничения_права")]
        public string RestrictionRight
        {
            get
            {
                return this.ограничения_праваField;
            }
            set
            {
                this.ограничения_праваField = value;
            }
        }
    }
}
