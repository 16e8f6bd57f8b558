/*
 * Object model for XML serialization of a current-claims document. The root type holds a schema
 * string, a date, a debtor, a case number, a procedure type and an array of creditors, and each
 * creditor carries its own nested objects and claims. Every property passes straight through to a
 * private backing field, except the date, which is stored as a nullable DateTime and exposed as a
 * string through XMLModelDateHelper. Backing fields are hidden from the debugger. XmlSerializer
 * writes the public properties and names elements after them, since no element attributes are
 * given.
 */
namespace OBVEVO.DataExchange.DatamartExport.Xml {
    using System.Diagnostics;
    
    
    /// <summary>
    /// XmlRoot sets the root element name and the namespace "myNamespace". The types below declare
    /// no namespace of their own, so their elements are written in the root's namespace.
    /// </summary>
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlRootAttribute("Оперативно_рабочая_информация_о_текущих_требованиях", Namespace="myNamespace")]
    public class Оперативно_рабочая_информация_о_текущих_требованиях {
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private string схемаField;
        
        /// <summary>
        /// Holds the parsed date. XmlSerializer skips private fields and sees only the string
        /// property below.
        /// </summary>
        private System.Nullable<System.DateTime> информация_на_датуField;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private Должник должникField;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private string номер_судебного_делаField;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private string тип_процедурыField;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private Кредитор[] кредиторыField;
        
        public string Схема {
            get {
                return this.схемаField;
            }
            set {
                this.схемаField = value;
            }
        }
        
        /// <summary>
        /// Reading gives a two-digit day and month plus the year, or an empty string when no date
        /// is set. Writing parses "d.M.yyyy", turns null or empty into no date, and throws
        /// FormatException on any other shape.
        /// </summary>
        public string Информация_на_дату {
            get {
                return OBVEVO.DataExchange.Xml.XMLModelDateHelper.GetDateString(this.информация_на_датуField);
            }
            set {
                this.информация_на_датуField = OBVEVO.DataExchange.Xml.XMLModelDateHelper.SetDate(value);
            }
        }
        
        public Должник Должник {
            get {
                return this.должникField;
            }
            set {
                this.должникField = value;
            }
        }
        
        public string Номер_судебного_дела {
            get {
                return this.номер_судебного_делаField;
            }
            set {
                this.номер_судебного_делаField = value;
            }
        }
        
        public string Тип_процедуры {
            get {
                return this.тип_процедурыField;
            }
            set {
                this.тип_процедурыField = value;
            }
        }
        
        /// <summary>
        /// A null array is not written. Otherwise the items are wrapped in a Кредиторы element,
        /// each named after its type.
        /// </summary>
        public Кредитор[] Кредиторы {
            get {
                return this.кредиторыField;
            }
            set {
                this.кредиторыField = value;
            }
        }
    }

    /// <summary>
    /// Holds three plain strings with no format or length checks. A null property is left out of
    /// the XML.
    /// </summary>
    public class Должник {
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private string наименованиеField;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private string ОГРНField;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private string ИННField;
        
        public string Наименование {
            get {
                return this.наименованиеField;
            }
            set {
                this.наименованиеField = value;
            }
        }
        
        public string ОГРН {
            get {
                return this.ОГРНField;
            }
            set {
                this.ОГРНField = value;
            }
        }
        
        public string ИНН {
            get {
                return this.ИННField;
            }
            set {
                this.ИННField = value;
            }
        }
    }

    /// <summary>
    /// No rule ties Организация and Физическое_лицо together, so both may be set and each non-null
    /// one is written.
    /// </summary>
    public class Кредитор {
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private System.Guid iD_КредитораField;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private Организация организацияField;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private Физическое_лицо физическое_лицоField;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private string адресField;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private string адрес_почтовых_уведомленийField;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private string контактные_телефоныField;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private Банковские_реквизиты банковские_реквизитыField;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private Требование[] требованияField;
        
        /// <summary>
        /// A Guid is a value type, so this element is always written, as the empty Guid when never
        /// assigned.
        /// </summary>
        public System.Guid ID_Кредитора {
            get {
                return this.iD_КредитораField;
            }
            set {
                this.iD_КредитораField = value;
            }
        }
        
        public Организация Организация {
            get {
                return this.организацияField;
            }
            set {
                this.организацияField = value;
            }
        }
        
        public Физическое_лицо Физическое_лицо {
            get {
                return this.физическое_лицоField;
            }
            set {
                this.физическое_лицоField = value;
            }
        }
        
        public string Адрес {
            get {
                return this.адресField;
            }
            set {
                this.адресField = value;
            }
        }
        
        public string Адрес_почтовых_уведомлений {
            get {
                return this.адрес_почтовых_уведомленийField;
            }
            set {
                this.адрес_почтовых_уведомленийField = value;
            }
        }
        
        public string Контактные_телефоны {
            get {
                return this.контактные_телефоныField;
            }
            set {
                this.контактные_телефоныField = value;
            }
        }
        
        public Банковские_реквизиты Банковские_реквизиты {
            get {
                return this.банковские_реквизитыField;
            }
            set {
                this.банковские_реквизитыField = value;
            }
        }
        
        /// <summary>
        /// As with Кредиторы, a null array is omitted.
        /// </summary>
        public Требование[] Требования {
            get {
                return this.требованияField;
            }
            set {
                this.требованияField = value;
            }
        }
    }
}
