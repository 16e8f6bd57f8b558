/*
 * Holds one company's details as plain string properties that Newtonsoft.Json reads and writes
 * under the key names in each JsonProperty attribute; no value is checked, trimmed or derived, so
 * a property stays null when its key is absent from the JSON.
 */
namespace App.Mail.Tracking
{
    using Newtonsoft.Json;
    
    /// <summary>
    /// Declares no constructor, so Newtonsoft.Json creates instances through the implicit
    /// parameterless one and then assigns each property it finds; every value starts as null.
    /// </summary>
    public class CompanyDetails {
        /// <summary>
        /// Each backing field is reached only through its property, so the attribute on that
        /// property decides the JSON key, not the field name.
        /// </summary>
        private string id;
        
        private string fullName;
        
        private string shortName;
        
        private string inn;
        
        private string bik;
        
        private string ogrn;
        
        private string okpo;
        
        private string personName;
        
        private string address;
        
        private string fullAddress;
        
        private string region;
        
        private string correspondentAccount;
        
        /// <summary>
        /// Renaming a property leaves the JSON unchanged, but editing an attribute string changes
        /// the key that is read and written, so payloads that use the old key stop filling that
        /// property.
        /// </summary>
        [Newtonsoft.Json.JsonPropertyAttribute("id")]
        public string Id {
            get {
                return this.id;
            }
            set {
                this.id = value;
            }
        }
        
        [Newtonsoft.Json.JsonPropertyAttribute("fullname")]
        public string FullName {
            get {
                return this.fullName;
            }
            set {
                this.fullName = value;
            }
        }
        
        [Newtonsoft.Json.JsonPropertyAttribute("shortname")]
        public string ShortName {
            get {
                return this.shortName;
            }
            set {
                this.shortName = value;
            }
        }
        
        [Newtonsoft.Json.JsonPropertyAttribute("inn")]
        public string Inn {
            get {
                return this.inn;
            }
            set {
                this.inn = value;
            }
        }
        
        [Newtonsoft.Json.JsonPropertyAttribute("bik")]
        public string Bik {
            get {
                return this.bik;
            }
            set {
                this.bik = value;
            }
        }
        
        [Newtonsoft.Json.JsonPropertyAttribute("ogrn")]
        public string Ogrn {
            get {
                return this.ogrn;
            }
            set {
                this.ogrn = value;
            }
        }
        
        [Newtonsoft.Json.JsonPropertyAttribute("okpo")]
        public string Okpo {
            get {
                return this.okpo;
            }
            set {
                this.okpo = value;
            }
        }
        
        /// <summary>
        /// The JSON key "fio" does not match the property name, so anything searching serialized
        /// data for this value must look for "fio".
        /// </summary>
        [Newtonsoft.Json.JsonPropertyAttribute("fio")]
        public string PersonName {
            get {
                return this.personName;
            }
            set {
                this.personName = value;
            }
        }
        
        [Newtonsoft.Json.JsonPropertyAttribute("address")]
        public string Address {
            get {
                return this.address;
            }
            set {
                this.address = value;
            }
        }
        
        /// <summary>
        /// This key uses an underscore, "address_full", unlike the other keys in this class.
        /// </summary>
        [Newtonsoft.Json.JsonPropertyAttribute("address_full")]
        public string FullAddress {
            get {
                return this.fullAddress;
            }
            set {
                this.fullAddress = value;
            }
        }
        
        [Newtonsoft.Json.JsonPropertyAttribute("region")]
        public string Region {
            get {
                return this.region;
            }
            set {
                this.region = value;
            }
        }
        
        /// <summary>
        /// The only mixed-case key here; serialization writes it exactly as "cAccount".
        /// </summary>
        [Newtonsoft.Json.JsonPropertyAttribute("cAccount")]
        public string CorrespondentAccount {
            get {
                return this.correspondentAccount;
            }
            set {
                this.correspondentAccount = value;
            }
        }
    }
}
