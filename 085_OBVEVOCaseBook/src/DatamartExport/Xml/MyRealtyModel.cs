/*
 * Describes one property entry for the XML export as a plain class whose private backing fields
 * are reached only through public get/set properties. No property carries an XmlElement attribute,
 * so XmlSerializer names each element after the property itself, Cyrillic spelling included.
 * Renaming a property therefore changes the output.
 */
using System.Diagnostics;
using System.Xml.Serialization;

namespace OBVEVO.CaseBook.DatamartExport.Xml
{
    public class Имущество
    {
        /// <summary>
        /// Hidden from debugger variable windows, so only the matching public property shows.
        /// XmlSerializer does not read private fields, so the property is the only route into the
        /// XML.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private long номерField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string наименованиеField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Стоимость стоимостьField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string третье_лицоField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string доп_информацияField;

        /// <summary>
        /// A long is a value type, so this element is always written; an unset number appears as 0.
        /// </summary>
        public long Номер
        {
            get
            {
                return this.номерField;
            }
            set
            {
                this.номерField = value;
            }
        }

        public string Наименование
        {
            get
            {
                return this.наименованиеField;
            }
            set
            {
                this.наименованиеField = value;
            }
        }

        public Стоимость Стоимость
        {
            get
            {
                return this.стоимостьField;
            }
            set
            {
                this.стоимостьField = value;
            }
        }

        public string Третье_лицо
        {
            get
            {
                return this.третье_лицоField;
            }
            set
            {
                this.третье_лицоField = value;
            }
        }

        public string Доп_информация
        {
            get
            {
                return this.доп_информацияField;
            }
            set
            {
                this.доп_информацияField = value;
            }
        }
    }
}
