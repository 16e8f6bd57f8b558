/*
 * Holds the three parts of a person's name as independent strings. Nothing joins, trims or
 * requires them, so any part may be null and is then left out of the XML.
 */
namespace Efrsb.Messages {
    public class PersonName {
        
        private string firstNameField;
        
        /// <summary>
        /// May legitimately be null, so code that builds a full name must handle the missing part.
        /// </summary>
        private string middleNameField;
        
        private string lastNameField;
        
        /// <remarks/>
        public string FirstName {
            get {
                return this.firstNameField;
            }
            set {
                this.firstNameField = value;
            }
        }
        
        /// <remarks/>
        public string MiddleName {
            get {
                return this.middleNameField;
            }
            set {
                this.middleNameField = value;
            }
        }
        
        /// <remarks/>
        public string LastName {
            get {
                return this.lastNameField;
            }
            set {
                this.lastNameField = value;
            }
        }
    }
}
