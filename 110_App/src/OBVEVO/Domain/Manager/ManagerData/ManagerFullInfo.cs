/*
 * Deserialization target for a manager's full profile from Russian-keyed JSON: name forms,
 * contacts, passport and identity numbers, addresses and an optional ManagerSro block. Addresses
 * come in mixed shapes: the juridical one is a structured ManagerAddress, home and postal ones
 * arrive both as a single string and as a flat ManagerAddressPart, and the business address only
 * as a string.
 */
using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.Manager.ManagerData
{
    public class ManagerFullInfo
    {
        /// <summary>
        /// Nullable, so a missing or null id stays null instead of becoming Guid.Empty.
        /// </summary>
        [JsonProperty("id")]
        public Guid? Id { get; set; }
        [JsonProperty("имя")]
        public string FirstName { get; set; }
        [JsonProperty("фамилия")]
        public string LastName { get; set; }
        [JsonProperty("отчество")]
        public string MiddleName { get; set; }
        [JsonProperty("полноеИмя")]
        public string FullName { get; set; }
        [JsonProperty("полноеИмяРодПадеж")]
        public string FullNameGenetive { get; set; }
        [JsonProperty("сокрИмя")]
        public string ShortName { get; set; }
        /// <summary>
        /// Stored as bool, so a missing key leaves it false; this code does not define which sex
        /// true stands for.
        /// </summary>
        [JsonProperty("пол")]
        public bool Sex { get; set; }
        [JsonProperty("юрАдрес")]
        public ManagerAddress JuridicalAddress { get; set; }
        [JsonProperty("домашнийАдрес")]
        public string HomeAddress { get; set; }
        [JsonProperty("домашнийАдресЧасти")]
        public ManagerAddressPart HomeAddressPart { get; set; }
        [JsonProperty("почтовыйАдрес")]
        public string PostAddress { get; set; }
        [JsonProperty("почтовыйАдресЧасти")]
        public ManagerAddressPart PostAddressPart { get; set; }
        [JsonProperty("телефон")]
        public string Phone { get; set; }
        [JsonProperty("сотТелефон")]
        public string CellPhone { get; set; }
        [JsonProperty("элПочта")]
        public string Email { get; set; }
        [JsonProperty("факс")]
        public string Fax { get; set; }
        [JsonProperty("паспортСерия")]
        public string PassportSerial { get; set; }
        [JsonProperty("паспортНомер")]
        public string PassportNumber { get; set; }
        [JsonProperty("паспортВыдан")]
        public string PassportGivenBy { get; set; }
        /// <summary>
        /// Kept as the raw JSON string; no date parsing or format check happens here.
        /// </summary>
        [JsonProperty("датаРожд")]
        public string BirthDate { get; set; }
        [JsonProperty("местоРожд")]
        public string BirthPlace { get; set; }
        [JsonProperty("инн")]
        public string INN { get; set; }
        [JsonProperty("снилс")]
        public string SNILS { get; set; }
        /// <summary>
        /// Null by default, so callers must check for null whenever the сро key is absent or null.
        /// </summary>
        [JsonProperty("сро")]
        public ManagerSro SRO { get; set; } = null;
        [JsonProperty("рабочийАдрес")]
        public string BusinessAddress { get; set; }
    }
}
