/*
 * Pairs a publisher type code, read and written as an XML attribute, with an ArbitrManager child
 * element that stays null when absent. Nothing here ties the type value to whether the manager is
 * set.
 */
namespace Interop.Mimelio.efrsb {

    using System.Xml.Serialization;

    public class PublisherInfo {
        private string publisherTypeField;
        private ArbitrManager arbitrManagerField;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string PublisherType {
            get => publisherTypeField;
            set => publisherTypeField = value;
        }

        public ArbitrManager ArbitrManager {
            get => arbitrManagerField;
            set => arbitrManagerField = value;
        }
    }
}
