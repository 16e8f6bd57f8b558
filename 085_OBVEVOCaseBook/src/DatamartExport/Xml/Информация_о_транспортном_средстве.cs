/*
 * Stores vehicle registration and identification data for the export: registration date, colour,
 * engine, body and chassis numbers, document numbers, power and VIN. All ten values are strings in
 * private fields hidden from the debugger, exposed by get/set properties. The file does not import
 * System.Xml.Serialization and sets no attributes, so XmlSerializer names each element after its
 * property, from Дата_учета to VIN.
 */
using System.Diagnostics;

namespace OBVEVO.CaseBook.DatamartExport.Xml
{
    public class Информация_о_транспортном_средстве
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string дата_учетаField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string цветField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string гаммаField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string номер_двигателяField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string номер_кузоваField;

        /// <summary>
        /// Unlike its neighbours, this field carries no Field suffix. Only the property name
        /// Номер_шасси reaches the XML, so the field name has no effect on output.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string номер_шасси;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string номер_птсField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string номер_свидетельстваField;

        /// <summary>
        /// Power is text, so its value and any unit are written as given, with no number
        /// formatting.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string мощностьField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string vINField;

        /// <summary>
        /// The date is a string, so its format is set by whoever assigns it, and no parsing happens
        /// here.
        /// </summary>
        public string Дата_учета
        {
            get
            {
                return this.дата_учетаField;
            }
            set
            {
                this.дата_учетаField = value;
            }
        }

        public string Цвет
        {
            get
            {
                return this.цветField;
            }
            set
            {
                this.цветField = value;
            }
        }

        public string Гамма
        {
            get
            {
                return this.гаммаField;
            }
            set
            {
                this.гаммаField = value;
            }
        }

        public string Номер_двигателя
        {
            get
            {
                return this.номер_двигателяField;
            }
            set
            {
                this.номер_двигателяField = value;
            }
        }

        public string Номер_кузова
        {
            get
            {
                return this.номер_кузоваField;
            }
            set
            {
                this.номер_кузоваField = value;
            }
        }

        public string Номер_шасси
        {
            get
            {
                return this.номер_шасси;
            }
            set
            {
                this.номер_шасси = value;
            }
        }

        /// <summary>
        /// A null number omits its element rather than writing an empty one.
        /// </summary>
        public string Номер_ПТС
        {
            get
            {
                return this.номер_птсField;
            }
            set
            {
                this.номер_птсField = value;
            }
        }

        public string Номер_свидетельства
        {
            get
            {
                return this.номер_свидетельстваField;
            }
            set
            {
                this.номер_свидетельстваField = value;
            }
        }

        public string Мощность
        {
            get
            {
                return this.мощностьField;
            }
            set
            {
                this.мощностьField = value;
            }
        }

        /// <summary>
        /// The element is named VIN, in Latin letters, because the property name is used as is.
        /// </summary>
        public string VIN
        {
            get
            {
                return this.vINField;
            }
            set
            {
                this.vINField = value;
            }
        }
    }
}
