/*
 * Describes a person or organisation by names, identifiers, passport data, phone and two
 * addresses, with JSON names that differ from some property names. The address properties never
 * return null, and FullName builds a display name that depends on IsPhysical.
 */
using Newtonsoft.Json;
using System;

namespace GARTARO.Subsidiary.Data
{
    public class ContactInfo
    {
        public Guid? ContactId { get; set; }

        public string Lastname { get; set; }
        public string Firstname { get; set; }
        public string Middlename { get; set; }
        public DateTime? Birthday { get; set; }
        public string Inn { get; set; }
        [JsonProperty("ContactSnils")]
        public string Snils { get; set; }
        /// <summary>
        /// Newtonsoft reads and writes this private field because of the attribute, and the field
        /// starts as an empty address, so a new instance already has one.
        /// </summary>
        [JsonProperty("ContactAddress")]
        private ContactAddress _addrFact = new ContactAddress();
        public ContactAddress AddressFact
        {
            // Replaces a null field with an empty address, so callers can read the address parts
            // without checking for null.
            get
            {
                if (_addrFact == null)
                    _addrFact = new ContactAddress();
                return _addrFact;
            }
            set
            {
                // Assigning null resets the address to an empty one instead of storing null.
                if (value != null)
                    _addrFact = value;
                else
                    _addrFact = new ContactAddress();
            }
        }

        [JsonProperty("ContactAddressPostal")]
        private ContactAddress _addrPostal = new ContactAddress();
        public ContactAddress AddressPostal
        {
            get
            {
                if (_addrPostal == null)
                    _addrPostal = new ContactAddress();
                return _addrPostal;
            }
            set
            {
                if (value != null)
                    _addrPostal = value;
                else
                    _addrPostal = new ContactAddress();
            }
        }

        [JsonProperty("ContactPassportSeries")]
        public string PassportSeries { get; set; }
        [JsonProperty("ContactPassportNumber")]
        public string PassportNumber { get; set; }
        [JsonProperty("ContactPassportGiven")]
        public string PassportGiven { get; set; }
        [JsonProperty("ContactPassportGivenDate")]
        public DateTime? PassportGivenDate { get; set; }
        public string HeadLastname { get; set; }
        public string HeadFirstname { get; set; }
        public string HeadMiddlename { get; set; }
        [JsonProperty("ContactPhone")]
        public string Phone { get; set; }
        public string Ogrn { get; set; }

        [JsonProperty("IsContactPhysical")]
        public bool IsPhysical { get; set; }

        public string FullName
        {
            get
            {
                // For a physical person the three names are joined with spaces and trimmed at both
                // ends, so a missing middle name leaves no trailing space; otherwise only Lastname
                // is returned.
                if (IsPhysical)
                    return $"{Lastname} {Firstname} {Middlename}".Trim();
                else
                    return Lastname;
            }
        }

    }
}
