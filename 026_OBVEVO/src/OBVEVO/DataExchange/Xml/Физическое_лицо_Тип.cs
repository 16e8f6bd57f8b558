/*
 * XML model for a natural person, with name parts, СНИЛС and ИНН, each a string property over a
 * private field. The three name elements are written whenever they are non-null. SNILS and INN are
 * also left out when they hold only spaces.
 */
namespace OBVEVO.DataExchange.Xml {
    using System.Diagnostics;
    using System.Xml.Serialization;
    
    
    [System.SerializableAttribute()]
    public class Физическое_лицо_Тип {
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private string имяField;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private string фамилияField;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private string отчествоField;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private string снилсField;
        
        [System.Diagnostics.DebuggerBrowsableAttribute(DebuggerBrowsableState.Never)]
        private string иннField;
        
        /// <summary>
        /// No ShouldSerialize method exists here, so an empty string is written as an empty Имя
        /// element. The same holds for Фамилия and Отчество.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute()]
        public string Имя {
            get {
                return this.имяField;
            }
            set {
                this.имяField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute()]
        public string Фамилия {
            get {
                return this.фамилияField;
            }
            set {
                this.фамилияField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute()]
        public string Отчество {
            get {
                return this.отчествоField;
            }
            set {
                this.отчествоField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute("СНИЛС")]
        public string SNILS {
            get {
                return this.снилсField;
            }
            set {
                this.снилсField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute("ИНН")]
        public string INN {
            get {
                return this.иннField;
            }
            set {
                this.иннField = value;
            }
        }
        
        /// <summary>
        /// Trims only the space character, so "   " is omitted but a tab-only value is written. The
        /// trimmed value is used only for this check, so " 123 " is written with its spaces.
        /// </summary>
        public bool ShouldSerializeINN() {
            if (INN == null)
                return false;
            return INN.Trim(new char[] { ' ' }) != string.Empty;
        }
        
        /// <summary>
        /// Applies the same rule as ShouldSerializeINN to SNILS.
        /// </summary>
        public bool ShouldSerializeSNILS()
        {
            if (SNILS == null)
                return false; 
            return SNILS.Trim(new char[] {' '}) != string.Empty;
        }
    }
}
