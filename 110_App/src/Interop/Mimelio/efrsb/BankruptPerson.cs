/*
 * Carries a bankrupt individual's details for XML serialization, with each property a plain
 * pass-through to its field. Id, InsolventCategoryName, the three name parts and Address are
 * attributes, while INN, Birthdate and Birthplace are child elements.
 */
namespace Interop.Mimelio.efrsb {

    using System.Xml.Serialization;

    public class BankruptPerson {
        private string idField;
        private string insolventCategoryNameField;
        private string firstNameField;
        private string middleNameField;
        private string lastNameField;
        private string addressField;
        private string iNNField;
        private string birthdateField;
        private string birthplaceField;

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
        public string FirstName {
            get => firstNameField;
            set => firstNameField = value;
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string MiddleName {
            get => middleNameField;
            set => middleNameField = value;
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string LastName {
            get => lastNameField;
            set => lastNameField = value;
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Address {
            get => addressField;
            set => addressField = value;
        }

        public string INN {
            get => iNNField;
            set => iNNField = value;
        }

        /// <summary>
        /// Birthdate is kept as raw text and nothing here parses or validates it, so any format in
        /// the XML passes through unchanged and turning it into a date is left to the caller.
        /// </summary>
        public string Birthdate {
            get => birthdateField;
            set => birthdateField = value;
        }

        public string Birthplace {
            get => birthplaceField;
            set => birthplaceField = value;
        }
    }
}
