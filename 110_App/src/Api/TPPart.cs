/*
 * Declares data contract types whose serialized shape is fixed by their DataMember names, not by
 * the C# property names. MailItemRequest carries one mail item's recipient, address, weight,
 * notice flags and rates. AddressReference and PersonReference pair an id with raw text. The
 * remaining classes hold results for shipments, operations, normalized addresses, batch imports
 * and recipient validation. No member validates or converts anything: each property reads or
 * writes its backing field directly. Results carry the same "id" and "original-address" or
 * "original-fio" keys as the reference they mirror.
 */
using System;
using System.Runtime.Serialization;

namespace Api
{
    /// <summary>
    /// Data contract serialization is opt-in, so only the DataMember properties below reach the
    /// wire. Every field except the note has such a property.
    /// </summary>
    [DataContract]
    public class MailItemRequest
    {
        /// <summary>
        /// Nullable, so this flag has three states: a caller can leave it null as distinct from
        /// false. The other flags are plain bool and read as false when never set.
        /// </summary>
        private bool? noReturn;

        /// <summary>
        /// The recipient name is kept apart from the surname, given-name and middle-name fields,
        /// and nothing in this class keeps the two forms consistent.
        /// </summary>
        private string recipientName;

        // envelope contains a simple notice
        private bool withSimpleNotice;

        // envelope contains an order of notice
        private bool withOrderOfNotice;

        // insurance value
        private int insuranceValue;

        // envelope type
        private string envelopeType;

        // payment method
        private string paymentMethod;

        // surname
        private string surname;

        // first name
        private string givenName;

        // middle name
        private string middleName;

        // envelope contains an electronic notice
        private bool withElectronicNotice;

        /// <summary>
        /// Held as an int with no range check, so any value is accepted, including the default 0
        /// when it is never assigned.
        /// </summary>
        private int mailDirect;

        // recipient address type
        private string addressTypeTo;

        // postal index
        private int indexTo;

        // region
        private string regionTo;

        // place
        private string placeTo;

        // street
        private string streetTo;

        // house
        private string houseTo;

        // location
        private string locationTo;

        /// <summary>
        /// Stored as a string, matching the "num-address-type" string in NormalizedAddressResult,
        /// so the value can be copied across without conversion.
        /// </summary>
        private string numAddressTypeTo;

        // letter
        private string letterTo;

        // room
        private string roomTo;

        /// <summary>
        /// Like the other address parts ending in "To", this is free text with no format check; it
        /// mirrors Slash in NormalizedAddressResult.
        /// </summary>
        private string slashTo;

        // office
        private string officeTo;

        // building
        private string buildingTo;

        // corpus
        private string corpusTo;

        // area
        private string areaTo;

        // mass
        private int mass;

        // mail category
        private string mailCategory;

        // mail type
        private string mailType;

        // order number
        private string orderNumber;

        // total rate without vat
        private int totalRateWithoutVat;

        // total vat
        private int totalVat;

        private string barcode;

        /// <summary>
        /// The per-component rates are strings while the totals above are ints, so any arithmetic
        /// across them needs parsing first. Nothing here ties the totals to their components.
        /// </summary>
        private string groundRateWithVat;

        private string massRateWithVat;

        private string noticeRateWithVat;

        private string postOfficeCode;

        /// <summary>
        /// The note has no DataMember property, only GetNote and SetNote, so it lives on the object
        /// but is left out when the request is serialized or deserialized.
        /// </summary>
        private string note;

        private string comment;

        private string id;

        // envelope contains an uzeuv notice
        private bool withUzeuvNotice;


        /// <summary>
        /// The Name string is the contract. Renaming the C# property keeps the wire format, but
        /// editing Name changes the key that the other side reads.
        /// </summary>
        [DataMemberAttribute(Name = "no-return")]
        public bool? NoReturn { get { return this.noReturn; } set { this.noReturn = value; } }

        [DataMemberAttribute(Name = "recipient-name")]
        public string RecipientName { get { return this.recipientName; } set { this.recipientName = value; } }

        [DataMemberAttribute(Name = "with-simple-notice")]
        public bool WithSimpleNotice { get { return this.withSimpleNotice; } set { this.withSimpleNotice = value; } }

        [DataMemberAttribute(Name = "with-order-of-notice")]
        public bool WithOrderOfNotice { get { return this.withOrderOfNotice; } set { this.withOrderOfNotice = value; } }

        /// <summary>
        /// The wire key is the shortened "insr-value", not the property name, so searches for the
        /// serialized field must use this string.
        /// </summary>
        [DataMemberAttribute(Name = "insr-value")]
        public int InsuranceValue { get { return this.insuranceValue; } set { this.insuranceValue = value; } }

        [DataMemberAttribute(Name = "envelope-type")]
        public string EnvelopeType { get { return this.envelopeType; } set { this.envelopeType = value; } }

        [DataMemberAttribute(Name = "payment-method")]
        public string PaymentMethod { get { return this.paymentMethod; } set { this.paymentMethod = value; } }

        [DataMemberAttribute(Name = "surname")]
        public string Surname { get { return this.surname; } set { this.surname = value; } }

        [DataMemberAttribute(Name = "given-name")]
        public string GivenName { get { return this.givenName; } set { this.givenName = value; } }

        [DataMemberAttribute(Name = "middle-name")]
        public string MiddleName { get { return this.middleName; } set { this.middleName = value; } }

        [DataMemberAttribute(Name = "mail-direct")]
        public int MailDirect { get { return this.mailDirect; } set { this.mailDirect = value; } }

        [DataMemberAttribute(Name = "address-type-to")]
        public string AddressTypeTo { get { return this.addressTypeTo; } set { this.addressTypeTo = value; } }

        /// <summary>
        /// This postal index is an int, while NormalizedAddressResult.Index is a string. Copying
        /// one into the other needs parsing, and an int cannot keep a leading zero.
        /// </summary>
        [DataMemberAttribute(Name = "index-to")]
        public int IndexTo { get { return this.indexTo; } set { this.indexTo = value; } }

        [DataMemberAttribute(Name = "region-to")]
        public string RegionTo { get { return this.regionTo; } set { this.regionTo = value; } }

        [DataMemberAttribute(Name = "place-to")]
        public string PlaceTo { get { return this.placeTo; } set { this.placeTo = value; } }

        [DataMemberAttribute(Name = "street-to")]
        public string StreetTo { get { return this.streetTo; } set { this.streetTo = value; } }

        [DataMemberAttribute(Name = "house-to")]
        public string HouseTo { get { return this.houseTo; } set { this.houseTo = value; } }

        [DataMemberAttribute(Name = "location-to")]
        public string LocationTo { get { return this.locationTo; } set { this.locationTo = value; } }

        [DataMemberAttribute(Name = "num-address-type-to")]
        public string NumAddressTypeTo { get { return this.numAddressTypeTo; } set { this.numAddressTypeTo = value; } }

        [DataMemberAttribute(Name = "letter-to")]
        public string LetterTo { get { return this.letterTo; } set { this.letterTo = value; } }

        [DataMemberAttribute(Name = "room-to")]
        public string RoomTo { get { return this.roomTo; } set { this.roomTo = value; } }

        [DataMemberAttribute(Name = "slash-to")]
        public string SlashTo { get { return this.slashTo; } set { this.slashTo = value; } }

        [DataMemberAttribute(Name = "office-to")]
        public string OfficeTo { get { return this.officeTo; } set { this.officeTo = value; } }

        [DataMemberAttribute(Name = "building-to")]
        public string BuildingTo { get { return this.buildingTo; } set { this.buildingTo = value; } }

        [DataMemberAttribute(Name = "corpus-to")]
        public string CorpusTo { get { return this.corpusTo; } set { this.corpusTo = value; } }

        [DataMemberAttribute(Name = "area-to")]
        public string AreaTo { get { return this.areaTo; } set { this.areaTo = value; } }

        /// <summary>
        /// Mass is an int whose default is 0. Since EmitDefaultValue is not turned off, an unset
        /// mass is written as 0 rather than left out.
        /// </summary>
        [DataMemberAttribute(Name = "mass")]
        public int Mass { get { return this.mass; } set { this.mass = value; } }

        [DataMemberAttribute(Name = "mail-category")]
        public string MailCategory { get { return this.mailCategory; } set { this.mailCategory = value; } }

        [DataMemberAttribute(Name = "mail-type")]
        public string MailType { get { return this.mailType; } set { this.mailType = value; } }

        /// <summary>
        /// Serialized under the shortened key "order-num".
        /// </summary>
        [DataMemberAttribute(Name = "order-num")]
        public string OrderNumber { get { return this.orderNumber; } set { this.orderNumber = value; } }

        /// <summary>
        /// The wire key abbreviates "without" as "wo"; the value is an int like "total-vat", so it
        /// can hold only whole units.
        /// </summary>
        [DataMemberAttribute(Name = "total-rate-wo-vat")]
        public int TotalRateWithoutVat { get { return this.totalRateWithoutVat; } set { this.totalRateWithoutVat = value; } }

        [DataMemberAttribute(Name = "total-vat")]
        public int TotalVat { get { return this.totalVat; } set { this.totalVat = value; } }

        [DataMemberAttribute(Name = "barcode")]
        public string Barcode { get { return this.barcode; } set { this.barcode = value; } }

        [DataMemberAttribute(Name = "ground-rate-with-vat")]
        public string GroundRateWithVat { get { return this.groundRateWithVat; } set { this.groundRateWithVat = value; } }

        [DataMemberAttribute(Name = "mass-rate-with-vat")]
        public string MassRateWithVat { get { return this.massRateWithVat; } set { this.massRateWithVat = value; } }

        [DataMemberAttribute(Name = "notice-rate-with-vat")]
        public string NoticeRateWithVat { get { return this.noticeRateWithVat; } set { this.noticeRateWithVat = value; } }

        [DataMemberAttribute(Name = "postoffice-code")]
        public string PostOfficeCode { get { return this.postOfficeCode; } set { this.postOfficeCode = value; } }

        /// <summary>
        /// Returns the field as stored, which is null until SetNote is called; it never goes
        /// through serialization.
        /// </summary>
        public string GetNote()
        {
            return note;
        }

        /// <summary>
        /// Stores the reference exactly as given, with no trimming or null check, and changes
        /// nothing in the serialized output.
        /// </summary>
        public void SetNote(string newNote)
        {
            note = newNote;
        }

        [DataMemberAttribute(Name = "comment")]
        public string Comment { get { return this.comment; } set { this.comment = value; } }

        [DataMemberAttribute(Name = "id")]
        public string Id { get { return this.id; } set { this.id = value; } }

        [DataMemberAttribute(Name = "with-electronic-notice")]
        public bool WithElectronicNotice { get { return this.withElectronicNotice; } set { this.withElectronicNotice = value; } }

        /// <summary>
        /// The notice flags are independent booleans, and nothing here stops several of them from
        /// being true at once.
        /// </summary>
        [DataMemberAttribute(Name = "with-uzeuv-notice")]
        public bool WithUzeuvNotice { get { return this.withUzeuvNotice; } set { this.withUzeuvNotice = value; } }
    }

    /// <summary>
    /// Sends one raw address together with an id chosen by the caller; NormalizedAddressResult
    /// returns the same "id" and "original-address" keys.
    /// </summary>
    [DataContract]
    public class AddressReference
    {
        // id
        private string id;

        // address to normalize
        private string originalAddress;

        /// <summary>
        /// The parameterless constructor leaves both fields null and serves object initializers;
        /// data contract deserialization sets the fields through the DataMember properties.
        /// </summary>
        public AddressReference() { }

        /// <summary>
        /// Assigns through the property setters rather than the fields, so any logic later added to
        /// the setters also runs here.
        /// </summary>
        public AddressReference(string id, string originalAddress)
        {
            Id = id;
            OriginalAddress = originalAddress;
        }

        [DataMemberAttribute(Name = "id")]
        public string Id
        {
            get { return this.id; }
            set { this.id = value; }
        }

        [DataMemberAttribute(Name = "original-address")]
        public string OriginalAddress
        {
            get { return this.originalAddress; }
            set { this.originalAddress = value; }
        }
    }

    /// <summary>
    /// Same shape as AddressReference, but for a full name. Its "original-fio" key reappears in
    /// RecipientValidationResult.
    /// </summary>
    [DataContract]
    public class PersonReference
    {
        // id
        private string id;

        // fio to normalize
        private string originalFullName;

        public PersonReference() { }

        /// <summary>
        /// Both arguments are stored as given; a null id or name is accepted and passed on
        /// unchanged.
        /// </summary>
        public PersonReference(string id, string originalFullName)
        {
            Id = id;
            OriginalFullName = originalFullName;
        }

        [DataMemberAttribute(Name = "id")]
        public string Id
        {
            get { return this.id; }
            set { this.id = value; }
        }

        /// <summary>
        /// The wire key is "original-fio" although the property is OriginalFullName;
        /// RecipientValidationResult uses the same key.
        /// </summary>
        [DataMemberAttribute(Name = "original-fio")]
        public string OriginalFullName
        {
            get { return this.originalFullName; }
            set { this.originalFullName = value; }
        }
    }

    /// <summary>
    /// Holds an error code as a string together with a flag, and neither value is interpreted here.
    /// </summary>
    [DataContract]
    public class ShipmentResult
    {
        // error code
        private string errorCode;

        /// <summary>
        /// Serialized as "f103-sent"; it reads false until set, so a missing value and an explicit
        /// false look the same.
        /// </summary>
        private bool form103Sent;

        [DataMemberAttribute(Name = "error-code")]
        public string ErrorCode
        {
            get { return this.errorCode; }
            set { this.errorCode = value; }
        }

        [DataMemberAttribute(Name = "f103-sent")]
        public bool Form103Sent
        {
            get { return this.form103Sent; }
            set { this.form103Sent = value; }
        }
    }

    /// <summary>
    /// Unlike BatchImportResponse, both lists start out empty when the object is built with new, so
    /// a fresh response can be filled without null checks.
    /// </summary>
    [DataContract]
    public class OperationResponse
    {
        // errors list
        private System.Collections.Generic.List<ErrorReport> errors = new System.Collections.Generic.List<ErrorReport>();

        // list of ids
        private System.Collections.Generic.List<string> resultIds = new System.Collections.Generic.List<string>();

        /// <summary>
        /// Field initializers run only under new. The data contract serializers build objects
        /// without running constructors, so a payload that lacks "errors" deserializes to null
        /// here.
        /// </summary>
        [DataMemberAttribute(Name = "errors")]
        public System.Collections.Generic.List<ErrorReport> Errors
        {
            get { return this.errors; }
            // The setter accepts null and replaces the list reference, which undoes the empty
            // default.
            set { this.errors = value; }
        }

        [DataMemberAttribute(Name = "result-ids")]
        public System.Collections.Generic.List<string> ResultIds
        {
            get { return this.resultIds; }
            set { this.resultIds = value; }
        }
    }

    /// <summary>
    /// Every part, the postal index included, is a string here. The keys drop the "-to" suffix used
    /// by MailItemRequest, so moving values between the two is a manual mapping.
    /// </summary>
    [DataContract]
    public class NormalizedAddressResult
    {
        // address type
        private string addressType;

        // area
        private string area;

        // region
        private string region;

        // street
        private string street;

        // location
        private string location;

        // letter
        private string letter;

        // hotel
        private string hotel;

        // house
        private string house;

        // id
        private string id;

        // postal index
        private string index;

        // building
        private string building;

        // corpus
        private string corpus;

        // office
        private string office;

        // room
        private string room;

        private string slash;

        // original address
        private string originalAddress;

        // place
        private string place;

        // quality code
        private string qualityCode;

        // validation code
        private string validationCode;

        private string numAddressType;


        /// <summary>
        /// Without an Order value, the data contract serializers write members alphabetically by
        /// Name, so the order of declarations below does not change the output.
        /// </summary>
        [DataMemberAttribute(Name = "address-type")]
        public string AddressType { get { return this.addressType; } set { this.addressType = value; } }

        [DataMemberAttribute(Name = "area")]
        public string Area { get { return this.area; } set { this.area = value; } }

        [DataMemberAttribute(Name = "building")]
        public string Building { get { return this.building; } set { this.building = value; } }

        [DataMemberAttribute(Name = "corpus")]
        public string Corpus { get { return this.corpus; } set { this.corpus = value; } }

        [DataMemberAttribute(Name = "hotel")]
        public string Hotel { get { return this.hotel; } set { this.hotel = value; } }

        [DataMemberAttribute(Name = "house")]
        public string House { get { return this.house; } set { this.house = value; } }

        [DataMemberAttribute(Name = "id")]
        public string Id { get { return this.id; } set { this.id = value; } }

        [DataMemberAttribute(Name = "index")]
        public string Index { get { return this.index; } set { this.index = value; } }

        [DataMemberAttribute(Name = "letter")]
        public string Letter { get { return this.letter; } set { this.letter = value; } }

        [DataMemberAttribute(Name = "location")]
        public string Location { get { return this.location; } set { this.location = value; } }

        [DataMemberAttribute(Name = "num-address-type")]
        public string NumAddressType { get { return this.numAddressType; } set { this.numAddressType = value; } }

        [DataMemberAttribute(Name = "original-address")]
        public string OriginalAddress { get { return this.originalAddress; } set { this.originalAddress = value; } }

        [DataMemberAttribute(Name = "place")]
        public string Place { get { return this.place; } set { this.place = value; } }

        /// <summary>
        /// The quality and validation codes are kept as opaque strings; nothing in this class gives
        /// them a meaning or checks their values.
        /// </summary>
        [DataMemberAttribute(Name = "quality-code")]
        public string QualityCode { get { return this.qualityCode; } set { this.qualityCode = value; } }

        [DataMemberAttribute(Name = "region")]
        public string Region { get { return this.region; } set { this.region = value; } }

        [DataMemberAttribute(Name = "room")]
        public string Room { get { return this.room; } set { this.room = value; } }

        [DataMemberAttribute(Name = "slash")]
        public string Slash { get { return this.slash; } set { this.slash = value; } }

        [DataMemberAttribute(Name = "street")]
        public string Street { get { return this.street; } set { this.street = value; } }

        [DataMemberAttribute(Name = "office")]
        public string Office { get { return this.office; } set { this.office = value; } }

        [DataMemberAttribute(Name = "validation-code")]
        public string ValidationCode { get { return this.validationCode; } set { this.validationCode = value; } }
    }

    /// <summary>
    /// All three lists start as null, so readers must check for null whether the object was
    /// deserialized or created with new.
    /// </summary>
    [DataContract]
    public class BatchImportResponse
    {
        /// <summary>
        /// No initializer here, unlike OperationResponse, so Batches stays null until it is
        /// assigned or filled in by deserialization.
        /// </summary>
        private System.Collections.Generic.List<ShipmentBatch> batches;

        /// <summary>
        /// This class holds ApiError items under "errors", while OperationResponse holds
        /// ErrorReport items under the same key, so the two error lists are different types.
        /// </summary>
        private System.Collections.Generic.List<ApiError> errors;

        private System.Collections.Generic.List<string> resultIds;

        [DataMemberAttribute(Name = "batches")]
        public System.Collections.Generic.List<ShipmentBatch> Batches { get { return this.batches; } set { this.batches = value; } }

        // errors list
        [DataMemberAttribute(Name = "errors")]
        public System.Collections.Generic.List<ApiError> Errors { get { return this.errors; } set { this.errors = value; } }

        // ids of items
        [DataMemberAttribute(Name = "result-ids")]
        public System.Collections.Generic.List<string> ResultIds { get { return this.resultIds; } set { this.resultIds = value; } }
    }

    /// <summary>
    /// Returns a full name split into parts, along with its quality code, id and raw "original-fio"
    /// text, all as strings.
    /// </summary>
    [DataContract]
    public class RecipientValidationResult
    {
        // middle name
        private string middleName;

        // original fio
        private string originalFullName;

        // surname
        private string surname;

        // name
        private string name;

        // id
        private string id;

        // quality code
        private string qualityCode;

        // validity
        private string isValid;


        [DataMemberAttribute(Name = "id")]
        public string Id { get { return this.id; } set { this.id = value; } }

        [DataMemberAttribute(Name = "middle-name")]
        public string MiddleName { get { return this.middleName; } set { this.middleName = value; } }

        /// <summary>
        /// The given name is serialized here as "name", whereas MailItemRequest uses "given-name",
        /// so copying a result into a request means mapping the key.
        /// </summary>
        [DataMemberAttribute(Name = "name")]
        public string Name { get { return this.name; } set { this.name = value; } }

        [DataMemberAttribute(Name = "original-fio")]
        public string OriginalFullName { get { return this.originalFullName; } set { this.originalFullName = value; } }

        [DataMemberAttribute(Name = "quality-code")]
        public string QualityCode { get { return this.qualityCode; } set { this.qualityCode = value; } }

        [DataMemberAttribute(Name = "surname")]
        public string Surname { get { return this.surname; } set { this.surname = value; } }

        /// <summary>
        /// Validity is a string, not a bool, so callers must compare string values; nothing in this
        /// class parses it.
        /// </summary>
        [DataMemberAttribute(Name = "valid")]
        public string IsValid { get { return this.isValid; } set { this.isValid = value; } }
    }
}
