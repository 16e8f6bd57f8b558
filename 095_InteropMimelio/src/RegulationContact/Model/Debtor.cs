/*
 * Describes a debtor for the regulation-contact API. Each DataMember name sets the key the
 * property is written under when the object is serialized to JSON.
 */
using System.Runtime.Serialization;

namespace Interop.Mimelio.RegulationContact.Model
{
    [DataContract]
    public sealed class Debtor
    {
        [DataMember(Name = "name")]
        public string FullName { get; set; }
        [DataMember(Name = "inn")]
        public string Inn { get; set; }
        [DataMember(Name = "ogrn")]
        public string Ogrn { get; set; }
        [DataMember(Name = "snils")]
        public string Snils { get; set; }

        /// <summary>
        /// Юридический адрес должника
        /// </summary>
        [DataMember(Name = "address")]
        public Address Address { get; set; }
        /// <summary>
        /// Почтовый адрес должника
        /// </summary>
        [DataMember(Name = "addressPostal")]
        public Address AddressPostal { get; set; }
        /// <summary>
        /// Фактический адрес должника
        /// </summary>
        [DataMember(Name = "addressFact")]
        public Address AddressFact { get; set; }

        /// <summary>
        /// Every string starts empty, and each of the three addresses is its own new Address. A
        /// fresh Debtor therefore serializes with empty strings and empty address objects instead
        /// of nulls. Editing one address never changes another.
        /// </summary>
        public Debtor()
        {
            this.FullName = string.Empty;
            this.Inn = string.Empty;
            this.Ogrn = string.Empty;
            this.Snils = string.Empty;

            this.Address = new Address();
            this.AddressFact = new Address();
            this.AddressPostal = new Address();
        }
    }
}
