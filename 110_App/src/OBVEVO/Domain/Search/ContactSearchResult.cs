/*
 * Receives one contact found by a search, bound by Json.NET to the service's JSON keys. Names,
 * registration numbers and passport fields arrive as strings, and two addresses arrive as
 * structured Address objects. Bank requisites come either as a structured bank with an account or
 * as free text. The property names differ from several keys: "fio" fills Director, "addressf"
 * fills AddressF and "address" fills СorrespondenceAddress.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.Converters.JsonConverters;
using System;

namespace OBVEVO.Domain.Search
{
    public class ContactSearchResult
    {
        [JsonProperty("id")]
        public Guid? Id { get; set; }

        [JsonProperty("shortname")]
        public string ShortName { get; set; }

        [JsonProperty("stitle")]
        public string ShortTitle { get; set; }

        [JsonProperty("title")]
        public string Title { get; set; }

        [JsonProperty("lastname")]
        public string LastName { get; set; }

        [JsonProperty("firstname")]
        public string FirstName { get; set; }

        [JsonProperty("middlename")]
        public string MiddleName { get; set; }

        [JsonProperty("fio")]
        public string Director { get; set; }

        [JsonProperty("inn")]
        public string INN { get; set; }

        [JsonProperty("ogrn")]
        public string OGRN { get; set; }

        [JsonProperty("city")]
        public string City { get; set; }

        [JsonProperty("region")]
        public string Region { get; set; }

        [JsonProperty("addressf")]
        public string AddressF { get; set; }

        /// <summary>
        /// Written as Address.Address because the OBVEVO.Domain.Address namespace and the class
        /// share one name.
        /// </summary>
        [JsonProperty("factAddress")]
        public Address.Address FactAdress { get; set; }

        [JsonProperty("address")]
        public string СorrespondenceAddress { get; set; }

        [JsonProperty("postAddress")]
        public Address.Address PostAddress { get; set; }

        /// <summary>
        /// BankRequisites is abstract, so Json.NET cannot create it on its own. The attribute sends
        /// reading and writing of "bank_req" through BankRequisitesConverter.
        /// </summary>
        [JsonProperty("bank_req")]
        [JsonConverter(typeof(BankRequisitesConverter))]
        public BankRequisites Bank { get; set; }

        [JsonProperty("phone")]
        public string Phone { get; set; }

        [JsonProperty("passportType")]
        public string PassportType { get; set; }

        [JsonProperty("passportSeries")]
        public string PassportSeries { get; set; }

        [JsonProperty("passportNumber")]
        public string PassportNumber { get; set; }

        [JsonProperty("passportGiven")]
        public string PassportGiven { get; set; }

        [JsonProperty("contactType")]
        public string ContactType { get; set; }
    }

    /// <summary>
    /// The base shared by the two forms of bank requisites. IsStructured tells callers which
    /// subclass they hold without a type check.
    /// </summary>
    public abstract class BankRequisites
    {
        public abstract bool IsStructured { get; }
    }

    /// <summary>
    /// Structured form: IsStructured is always true and is written as "is_structured", next to a
    /// Bank object and the account string under "schet".
    /// </summary>
    public class BankStructured : BankRequisites
    {
        [JsonProperty("is_structured")]
        public override bool IsStructured { get => true; }

        [JsonProperty("bank")]
        public Bank Bank { get; set; }

        [JsonProperty("schet")]
        public string Account { get; set; }
    }

    /// <summary>
    /// Free-text form: IsStructured is always false, and the whole requisites text is kept under
    /// "text".
    /// </summary>
    public class BankNonStructured : BankRequisites
    {
        [JsonProperty("is_structured")]
        public override bool IsStructured { get => false; }

        [JsonProperty("text")]
        public string Text { get; set; }
    }

    /// <summary>
    /// Bank details nested in BankStructured, with the BIK and correspondent account under "bik"
    /// and "korrschet".
    /// </summary>
    public class Bank
    {
        [JsonProperty("name")]
        public string Name { get; set; }

        [JsonProperty("branch_name")]
        public string BranchName { get; set; }

        [JsonProperty("bik")]
        public string BIK { get; set; }

        [JsonProperty("korrschet")]
        public string CorrespondentAccount { get; set; }
    }
}
