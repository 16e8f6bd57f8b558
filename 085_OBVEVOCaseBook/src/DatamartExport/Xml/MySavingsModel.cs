/*
 * Carries one bank-related entry for the export: type, bank name, bank ИНН, bank БИК and account.
 * All five members are strings behind private, debugger-hidden fields. No XmlElement attributes
 * are set, so the property names serve directly as XML element names.
 */
using System.Diagnostics;
using System.Xml.Serialization;

namespace OBVEVO.CaseBook.DatamartExport.Xml
{
    public class Информация_о_денежных_средствах
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string типField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string банкField;

        /// <summary>
        /// Bank identifiers are plain strings; a null one is left out of the XML instead of being
        /// written empty.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string банк_иннField;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string банк_бикField;

        /// <summary>
        /// Held as text, so long account numbers and leading zeros are kept exactly, with no
        /// numeric parsing or range check.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string счетField;

        public string Тип
        {
            get
            {
                return this.типField;
            }
            set
            {
                this.типField = value;
            }
        }

        public string Банк
        {
            get
            {
                return this.банкField;
            }
            set
            {
                this.банкField = value;
            }
        }

        public string Банк_ИНН
        {
            get
            {
                return this.банк_иннField;
            }
            set
            {
                this.банк_иннField = value;
            }
        }

        public string Банк_БИК
        {
            get
            {
                return this.банк_бикField;
            }
            set
            {
                this.банк_бикField = value;
            }
        }

        public string Счет
        {
            get
            {
                return this.счетField;
            }
            set
            {
                this.счетField = value;
            }
        }
    }
}
