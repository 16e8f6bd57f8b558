/*
 * Carries one bankrupt company's details for XML serialization, with every property a plain
 * pass-through to its backing field. Eight properties are written as XML attributes; INN alone
 * lacks the mark and is read and written as a child element. BankruptInfo links an instance
 * through its BankruptFirm property, next to the BankruptPerson counterpart.
 */
namespace Interop.Mimelio.efrsb {

    using System.Xml.Serialization;

    public class BankruptFirm {
        private string idField;
        private string insolventCategoryNameField;
        private string fullNameField;
        private string shortNameField;
        private string postAddressField;
        private string oKPOField;
        private string oGRNField;
        private string legalAddressField;
        private string iNNField;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Id {
            get => idField;
            set => idField = value;
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string InsolventCategoryName {
            get => insolventCategoryNameField;
            set => insolventCategoryNameField = value;
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string FullName {
            get => fullNameField;
            set => fullNameField = value;
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string ShortName {
            get => shortNameField;
            set => shortNameField = value;
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string PostAddress {
            get => postAddressField;
            set => postAddressField = value;
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string OKPO {
            get => oKPOField;
            set => oKPOField = value;
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string OGRN {
            get => oGRNField;
            set => oGRNField = value;
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string LegalAddress {
            get => legalAddressField;
            set => legalAddressField = value;
        }

        /// <summary>
        /// INN is an element, not an attribute, unlike every other property of this class; a value
        /// left null is omitted from the output.
        /// </summary>
        public string INN {
            get => iNNField;
            set => iNNField = value;
        }
    }
}
