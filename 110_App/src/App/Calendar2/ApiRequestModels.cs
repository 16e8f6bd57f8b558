/*
 * Plain data contracts for request and response bodies: each class keeps a private field per value
 * and exposes it through a property whose DataMember name sets the key on the wire. Json.NET
 * honors these names when a class carries DataContract, so when RegistryClient serializes an
 * EntityDetails or a PersonRecord, the keys sent are the DataMember names, not the C# property
 * names. EntityDetails nests three AddressDto objects. Both of these classes fill every member in
 * their constructors, while SuggestionItem and PersonRecord leave unset strings null.
 */
using System;
using System.Runtime.Serialization;

namespace App.Calendar2
{
    /// <summary>
    /// A suggestion entry whose short title travels under the key "stitle". It has no constructor,
    /// so every value starts as null until it is set or read in.
    /// </summary>
    [DataContract]
    public class SuggestionItem
    {
        private string uid;

        private string shortTitle;

        private string title;

        private string address;

        private string selectedName;

        [DataMember(Name = "uid")]
        public string Uid
        {
            get { return this.uid; }
            set { this.uid = value; }
        }

        [DataMember(Name = "stitle")]
        public string ShortTitle
        {
            get { return this.shortTitle; }
            set { this.shortTitle = value; }
        }

        [DataMember(Name = "title")]
        public string Title
        {
            get { return this.title; }
            set { this.title = value; }
        }

        [DataMember(Name = "address")]
        public string Address
        {
            get { return this.address; }
            set { this.address = value; }
        }

        [DataMember(Name = "selected_name")]
        public string SelectedName
        {
            get { return this.selectedName; }
            set { this.selectedName = value; }
        }
    }

    /// <summary>
    /// One address as four strings. Latitude and longitude are kept as text, not numbers, so no
    /// parsing or range check happens here.
    /// </summary>
    [DataContract]
    public sealed class AddressDto
    {
        private string addressText;

        private string regionCode;

        private string latitude;

        private string longitude;

        [DataMember(Name = "addressText")]
        public string AddressText
        {
            get { return this.addressText; }
            set { this.addressText = value; }
        }

        [DataMember(Name = "regionCode")]
        public string RegionCode
        {
            get { return this.regionCode; }
            set { this.regionCode = value; }
        }

        [DataMember(Name = "latitude")]
        public string Latitude
        {
            get { return this.latitude; }
            set { this.latitude = value; }
        }

        [DataMember(Name = "longitude")]
        public string Longitude
        {
            get { return this.longitude; }
            set { this.longitude = value; }
        }

        /// <summary>
        /// Starts every value as an empty string, so a fresh address serializes with empty strings
        /// rather than nulls.
        /// </summary>
        public AddressDto()
        {
            this.AddressText = string.Empty;
            this.RegionCode = string.Empty;
            this.Latitude = string.Empty;
            this.Longitude = string.Empty;
        }
    }

    [DataContract]
    public sealed class EntityDetails
    {
        private string name;

        private string inn;

        private string ogrn;

        private string snils;

        private AddressDto legalAddress;

        private AddressDto postalAddress;

        private AddressDto actualAddress;

        [DataMember(Name = "name")]
        public string Name
        {
            get { return this.name; }
            set { this.name = value; }
        }

        [DataMember(Name = "inn")]
        public string Inn
        {
            get { return this.inn; }
            set { this.inn = value; }
        }

        [DataMember(Name = "ogrn")]
        public string Ogrn
        {
            get { return this.ogrn; }
            set { this.ogrn = value; }
        }

        [DataMember(Name = "snils")]
        public string Snils
        {
            get { return this.snils; }
            set { this.snils = value; }
        }

        /// <summary>
        /// The legal address is sent under the plain key "address", while the postal and actual
        /// addresses use "addressPostal" and "addressFact". Renaming any of these keys changes what
        /// the service receives.
        /// </summary>
        [DataMember(Name = "address")]
        public AddressDto LegalAddress
        {
            get { return this.legalAddress; }
            set { this.legalAddress = value; }
        }

        [DataMember(Name = "addressPostal")]
        public AddressDto PostalAddress
        {
            get { return this.postalAddress; }
            set { this.postalAddress = value; }
        }

        [DataMember(Name = "addressFact")]
        public AddressDto ActualAddress
        {
            get { return this.actualAddress; }
            set { this.actualAddress = value; }
        }

        /// <summary>
        /// Fills all four strings with empty text and creates three separate AddressDto instances.
        /// The address properties are therefore not null after construction, and editing one
        /// address leaves the others unchanged.
        /// </summary>
        public EntityDetails()
        {
            this.Name = string.Empty;
            this.Inn = string.Empty;
            this.Ogrn = string.Empty;
            this.Snils = string.Empty;
            this.LegalAddress = new AddressDto();
            this.ActualAddress = new AddressDto();
            this.PostalAddress = new AddressDto();
        }
    }

    /// <summary>
    /// A person with no constructor, so all three values stay null until set; the full name goes
    /// out under the key "fio".
    /// </summary>
    [DataContract]
    public sealed class PersonRecord
    {
        private string inn;

        private string guid;

        private string fullName;

        [DataMember(Name = "inn")]
        public string Inn
        {
            get { return this.inn; }
            set { this.inn = value; }
        }

        [DataMember(Name = "guid")]
        public string Guid
        {
            get { return this.guid; }
            set { this.guid = value; }
        }

        [DataMember(Name = "fio")]
        public string FullName
        {
            get { return this.fullName; }
            set { this.fullName = value; }
        }
    }
}
