/*
 * XML-serialisable creditor record that holds either an organisation form or a person form, plus
 * contact, bank and claim data. The IsOrganization flag is kept out of the XML and set true in the
 * constructor. It works with the ShouldSerializeOrganization and ShouldSerializeFL pair so that
 * XmlSerializer picks exactly one of the two forms for each creditor. The other ShouldSerialize
 * methods leave out null or empty optional parts, so the output carries only what the caller
 * filled in.
 */
namespace OBVEVO.DataExchange.Xml
{
    using System;
    using System.Xml.Serialization;

    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(Физическое_лицо_Тип))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(Организация_Тип))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(Требование_Тип))]
    public class Кредитор_Тип
    {
        /// <summary>
        /// XmlIgnore keeps this flag out of the XML. An instance read back from a document
        /// therefore holds the constructor's true, whichever form the document contained.
        /// </summary>
        [XmlIgnore]
        public bool IsOrganization { get; set; }

        private Guid iD_КредитораField;

        private Организация_Тип организацияField;

        private Физическое_лицо_Тип физическое_лицоField;

        private string адрес_почтовых_уведомленийField;

        private string контактные_телефоныField;

        private Банковские_Реквизиты_Тип банковские_реквизитыField;
        
        private Требование_Тип[] требованияField;

        public Кредитор_Тип()
        {
            // Defaults to the organisation form. A person creditor that also has Organization set
            // needs this set to false, or its FL data is silently dropped and the Организация
            // element is written instead.
            IsOrganization = true;

        }

        [System.Xml.Serialization.XmlElementAttribute()]
        public Guid ID_Кредитора
        {
            get
            {
                return this.iD_КредитораField;
            }
            set
            {
                this.iD_КредитораField = value;
            }
        }

        [System.Xml.Serialization.XmlElementAttribute("Организация")]
        public Организация_Тип Organization
        {
            get
            {
                return this.организацияField;
            }
            set
            {
                this.организацияField = value;
            }
        }
        
        /// <summary>
        /// Writes the organisation element when IsOrganization is true, unless Organization is null
        /// and FL is set, in which case FL is written instead. If both are null, nothing is written.
        /// </summary>
        public bool ShouldSerializeOrganization()
        {
            // Trace: IsOrganization true, Organization null and FL set gives true && (false ||
            // false) = false, so FL is written instead. With IsOrganization false the result is
            // false whatever else is set.
            return IsOrganization && (Organization != null || FL == null);
        }

        [System.Xml.Serialization.XmlElementAttribute("Физическое_лицо")]
        public Физическое_лицо_Тип FL
        {
            get
            {
                return this.физическое_лицоField;
            }
            set
            {
                this.физическое_лицоField = value;
            }
        }

        /// <summary>
        /// This is the exact negation of ShouldSerializeOrganization, so the two forms never both
        /// appear. When it returns true while FL is null, XmlSerializer still writes no element for
        /// the null value.
        /// </summary>
        public bool ShouldSerializeFL()
        {
            return !ShouldSerializeOrganization();
        }

        [System.Xml.Serialization.XmlElementAttribute("Адрес_почтовых_уведомлений")]
        public string PostAdress
        {
            get
            {
                return this.адрес_почтовых_уведомленийField;
            }
            set
            {
                this.адрес_почтовых_уведомленийField = value;
            }
        }

        /// <summary>
        /// IsNullOrEmpty, unlike the Trim checks on identifiers in Должник_Тип and Организация_Тип,
        /// lets a spaces-only address through to the output.
        /// </summary>
        public bool ShouldSerializePostAdress()
        {
            return !string.IsNullOrEmpty(PostAdress);
        }

        [System.Xml.Serialization.XmlElementAttribute("Контактные_телефоны")]
        public string Phones
        {
            get
            {
                return this.контактные_телефоныField;
            }
            set
            {
                this.контактные_телефоныField = value;
            }
        }

        public bool ShouldSerializePhones()
        {
            return !string.IsNullOrEmpty(Phones);
        }

        /// <summary>
        /// Written as a Требования wrapper element with one Требование child per array entry.
        /// </summary>
        [System.Xml.Serialization.XmlArrayAttribute("Требования", IsNullable = false)]
        [System.Xml.Serialization.XmlArrayItemAttribute("Требование", IsNullable = false)]
        public Требование_Тип[] Claims
        {
            get
            {
                return this.требованияField;
            }
            set
            {
                this.требованияField = value;
            }
        }

        /// <summary>
        /// Null and zero-length arrays both return false, so no empty Требования wrapper is
        /// written.
        /// </summary>
        public bool ShouldSerializeClaims()
        {
            if (Claims == null) return false;
            if (Claims.Length == 0) return false;

            return true;
        }

        [System.Xml.Serialization.XmlElementAttribute("Банковские_реквизиты")]
        public Банковские_Реквизиты_Тип BankData
        {
            get
            {
                return this.банковские_реквизитыField;
            }
            set
            {
                this.банковские_реквизитыField = value;
            }
        }

        public bool ShouldSerializeBankData()
        {
            return BankData != null;
        }

    }
}
