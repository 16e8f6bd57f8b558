/*
 * A participant's identifiers, contact details, name, code, document reference and registration
 * details, serialized to XML under their property names because no attributes rename them. Every
 * property is a plain get/set over a private field with no checks or normalization.
 * ParticipantBase derives from this class, so all participant subclasses used as Creditor share
 * these elements.
 */
namespace Efrsb.Messages {
    
    public class Participant {
        
        /// <summary>
        /// Stored as text, so leading zeros survive; length and checksum are not checked.
        /// </summary>
        private string innField;
        
        private string ogrnField;
        
        private string addressField;
        
        private string phoneField;
        
        private string emailField;
        
        /// <summary>
        /// Serialized as a nested element holding name parts; a null value is omitted, not written
        /// as nil.
        /// </summary>
        private PersonName nameField;
        
        /// <summary>
        /// Kept as a raw string with no enum parsing, unlike the Code of CodedEntry.
        /// </summary>
        private string codeField;
        
        /// <summary>
        /// Written as a nested element of type MessageReference; a null value leaves the element
        /// out.
        /// </summary>
        private MessageReference documentField;
        
        private string registrationNumberField;
        
        private string registrarField;
        
        /// <summary>
        /// Free text; like every reference-typed property here, it reads as null when its element
        /// is absent.
        /// </summary>
        private string remarksField;
        
        /// <remarks/>
        public string Inn {
            get {
                return this.innField;
            }
            set {
                this.innField = value;
            }
        }
        
        /// <remarks/>
        public string Ogrn {
            get {
                return this.ogrnField;
            }
            set {
                this.ogrnField = value;
            }
        }
        
        /// <remarks/>
        public string Address {
            get {
                return this.addressField;
            }
            set {
                this.addressField = value;
            }
        }
        
        /// <remarks/>
        public string Phone {
            get {
                return this.phoneField;
            }
            set {
                this.phoneField = value;
            }
        }
        
        /// <remarks/>
        public string Email {
            get {
                return this.emailField;
            }
            set {
                this.emailField = value;
            }
        }
        
        /// <remarks/>
        public PersonName Name {
            get {
                return this.nameField;
            }
            set {
                this.nameField = value;
            }
        }
        
        /// <remarks/>
        public string Code {
            get {
                return this.codeField;
            }
            set {
                this.codeField = value;
            }
        }
        
        /// <remarks/>
        public MessageReference Document {
            get {
                return this.documentField;
            }
            set {
                this.documentField = value;
            }
        }
        
        /// <remarks/>
        public string RegistrationNumber {
            get {
                return this.registrationNumberField;
            }
            set {
                this.registrationNumberField = value;
            }
        }
        
        /// <remarks/>
        public string Registrar {
            get {
                return this.registrarField;
            }
            set {
                this.registrarField = value;
            }
        }
        
        /// <remarks/>
        public string Remarks {
            get {
                return this.remarksField;
            }
            set {
                this.remarksField = value;
            }
        }
    }
}
