/*
 * Holds arbitration manager data for XML reading and writing as a plain mutable object, where each
 * property just reads or writes its private field with no checks. Id, FirstName, MiddleName,
 * LastName, INN, SNILS and RegistryNumber carry XmlAttribute and map to attributes. OGRN, Sro and
 * CorrespondenceAddress have no mark, so the serializer's default rules map them to child
 * elements. A PublisherInfo reaches this type through its ArbitrManager property.
 */
namespace Interop.Mimelio.efrsb {

    using System.Xml.Serialization;

    public class ArbitrManager {
        private string idField;
        private string firstNameField;
        private string middleNameField;
        private string lastNameField;
        private string iNNField;
        private string sNILSField;
        private string registryNumberField;
        private string oGRNField;
        private Sro sroField;
        private string correspondenceAddressField;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Id {
            get => idField;
            set => idField = value;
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
        public string INN {
            get => iNNField;
            set => iNNField = value;
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string SNILS {
            get => sNILSField;
            set => sNILSField = value;
        }

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string RegistryNumber {
            get => registryNumberField;
            set => registryNumberField = value;
        }

        /// <summary>
        /// No XmlAttribute here, so OGRN is read and written as a child element; adding the mark
        /// would move the value into an attribute and change the XML shape.
        /// </summary>
        public string OGRN {
            get => oGRNField;
            set => oGRNField = value;
        }

        /// <summary>
        /// A null Sro is left out of serialized output, and it stays null after reading when the
        /// element is absent, so callers must check it before using its members.
        /// </summary>
        public Sro Sro {
            get => sroField;
            set => sroField = value;
        }

        public string CorrespondenceAddress {
            get => correspondenceAddressField;
            set => correspondenceAddressField = value;
        }
    }
}
