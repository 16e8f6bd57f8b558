/*
 * Carries the SRO record nested in ArbitrManager, with each property a plain pass-through to its
 * field. SroId is the only XML attribute; the other five properties serialize as child elements.
 */
namespace Interop.Mimelio.efrsb {

    using System.Xml.Serialization;

    public class Sro {
        private string sroIdField;
        private string sroNameField;
        private string sroRegistryNumberField;
        private string oGRNField;
        private string iNNField;
        private string legalAddressField;

        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string SroId {
            get => sroIdField;
            set => sroIdField = value;
        }

        /// <summary>
        /// Unlike SroId, this value and those below sit in child elements, so a reader looking for
        /// them as attributes of the Sro element finds none.
        /// </summary>
        public string SroName {
            get => sroNameField;
            set => sroNameField = value;
        }

        public string SroRegistryNumber {
            get => sroRegistryNumberField;
            set => sroRegistryNumberField = value;
        }

        public string OGRN {
            get => oGRNField;
            set => oGRNField = value;
        }

        public string INN {
            get => iNNField;
            set => iNNField = value;
        }

        public string LegalAddress {
            get => legalAddressField;
            set => legalAddressField = value;
        }
    }
}
