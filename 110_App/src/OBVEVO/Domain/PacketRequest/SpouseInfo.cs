/*
 * Extends PersonInfo with an IsCurrent flag, address, marriage and divorce certificates, a
 * contract, previous-name wording and death data. Every object or string property added here
 * starts with an instance or an empty string, so a spouse built in code or read from JSON lacking
 * these keys has none of them null. ContractModel and MarriageCertificateModel give the contract
 * and certificates their own keyed fields, with dates through DateConverter.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.Converters.JsonConverters;
using OBVEVO.Domain.DebtorFamily.Spouse;
using System;

namespace OBVEVO.Domain.PacketRequest
{
    public class SpouseInfo: PersonInfo
    {
        [JsonProperty("isCurrent")]
        public bool IsCurrent { get; set; }

        [JsonProperty("address")]
        public AddressModel Address { get; set; } = new AddressModel();

        /// <summary>
        /// Marriage and divorce certificates share MarriageCertificateModel, so both carry the same
        /// date, serial, number, GivenBy and file-name fields.
        /// </summary>
        [JsonProperty("marriageCertificate")]
        public MarriageCertificateModel MarriageCertificate { get; set; } = new MarriageCertificateModel();
        
        [JsonProperty("divorceCertificate")]
        public MarriageCertificateModel DivorceCertificate { get; set; } = new MarriageCertificateModel();

        [JsonProperty("contract")]
        public ContractModel Contract { get; set; } = new ContractModel();

        /// <summary>
        /// Defaults to an empty string, so string operations need no null check unless JSON
        /// supplies null.
        /// </summary>
        [JsonProperty("prevFioFormulation")]
        public string PrevFioFormulation{ get; set; } = string.Empty;

        [JsonProperty("shortPrevFioFormulation")]
        public string ShortPrevFioFormulation { get; set; } = string.Empty;

        [JsonProperty("deathInfo")]
        public SpouseDeathDataEntryModel DeathInfo { get; set; } = new SpouseDeathDataEntryModel();
    }

    public class ContractModel
    {
        [JsonProperty("name")]
        public string Name { get; set; }
        
        /// <summary>
        /// Nullable and converted by DateConverter like the Report dates; an absent date stays
        /// null.
        /// </summary>
        [JsonProperty("contractDate")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime? ContractDate { get; set; }
        
        [JsonProperty("number")]
        public string Number { get; set; }
    }

    public class MarriageCertificateModel
    {
        [JsonProperty("date")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime? Date { get; set; }

        [JsonProperty("serial")]
        public string Serial { get; set; }

        [JsonProperty("number")]
        public string Number { get; set; }

        [JsonProperty("givenBy")]
        public string GivenBy { get; set; }
        
        /// <summary>
        /// Holds only a file name, not the file content.
        /// </summary>
        [JsonProperty("docFileName")]
        public string DocFileName { get; set; }
    }

}
