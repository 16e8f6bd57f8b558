/*
 * Groups the bankrupt's type and category, both XML attributes, with a company record and a person
 * record, both child elements. The two records are independent properties, so either, both or
 * neither may be set. Nothing here chooses between them, and callers can tell which is present
 * only by null checks.
 */
namespace Interop.Mimelio.efrsb {

    using System.Xml.Serialization;

    public class BankruptInfo {
        private string bankruptTypeField;
        private string bankruptCategoryField;
        private BankruptFirm bankruptFirmField;
        private BankruptPerson bankruptPersonField;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string BankruptType {
            get => bankruptTypeField;
            set => bankruptTypeField = value;
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string BankruptCategory {
            get => bankruptCategoryField;
            set => bankruptCategoryField = value;
        }

        public BankruptFirm BankruptFirm {
            get => bankruptFirmField;
            set => bankruptFirmField = value;
        }

        public BankruptPerson BankruptPerson {
            get => bankruptPersonField;
            set => bankruptPersonField = value;
        }
    }
}
