/*
 * Describes a meeting participant with voting data: on top of NotifyMember it adds the voting
 * right, registration and natural-person flags under Russian JSON keys, and a large set of
 * contact-card fields under their own names. Nothing here is computed; the only logic is the
 * constructor, which makes a natural person the starting state.
 */
using System;
using Newtonsoft.Json;

namespace OBVEVO.Domain.CreditorMeetings.Member
{
    /// <summary>
    /// Участник собрания с правами на голосование.
    /// </summary>
    public class VoteMember: NotifyMember
    {
        /// <summary>
        /// No default-value handling here, so false is written too; the same holds for IsRegistred
        /// and IsPerson.
        /// </summary>
        [JsonProperty(PropertyName = "правоГолоса")]
        public bool CanVote { set; get; }
        [JsonProperty(PropertyName = "зарегистрирован")]
        public bool IsRegistred { set; get; }
        /// <summary>
        /// Starts true through the constructor, unlike the other two flags, which start false.
        /// </summary>
        [JsonProperty(PropertyName = "физЛицо")]
        public bool IsPerson { set; get; }

        // The contact's card as the lookup of meeting participants shows it (ContactDS columns of
        // the same names); the creditor-change window reads them back. Left out of the JSON while unset.
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public bool EditMode { set; get; }
        /// <summary>
        /// For a plain bool the default is false, so false and a missing key read back alike.
        /// </summary>
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public bool IgnoreMeetingState { set; get; }
        /// <summary>
        /// For strings only null counts as unset and is skipped.
        /// </summary>
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string ContactName { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string TypePerson { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public bool IsLiveWell { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string UseOrgName { set; get; }
        /// <summary>
        /// For a nullable date only null is skipped; DateTime.MinValue, for one, is still written.
        /// </summary>
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public DateTime? BornDate { set; get; }
        /// <summary>
        /// The default of a bool? is null, so an explicit false is written while an unset value is
        /// not.
        /// </summary>
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public bool? GenderSex { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string LegalAdress { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string ActualAdress { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string PostAdress { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string BankRekv { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string PassportName { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string PassportSeries { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string PassportNumber { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public DateTime? PassportDate { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string PassportCodeDivision { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string PassportIssued { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string VotMeeting { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string VotRealEmail { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string VotRepr { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string VotReprName { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string VotReprLink { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string VotInn { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string VotSnils { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string VotOgrn { set; get; }
        /// <summary>
        /// Only a null id is skipped; any assigned Guid is written.
        /// </summary>
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public Guid? OsnExtId { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string OsnRepresentitiveName { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string OsnRepresentitiveNameG { set; get; }
        /// <summary>
        /// These bool? flags have three states: null leaves the key out, true and false are both
        /// written.
        /// </summary>
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public bool? OsnIsGroupManagement { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public bool? OsnIsOwnerUd { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public bool? OsnIsPartOwner { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string OsnReprLink { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string OsnRepresentitiveOrgName { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string OsnRepresentivePhone { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string OsnRepresentiveEmail { set; get; }
        /// <summary>
        /// A nullable byte: 0 differs from the null default, so it is written.
        /// </summary>
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public byte? OsnIsAdvocate { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public string OsnCity { set; get; }
        [JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)] public Guid? OsnGuid { set; get; }

        /// <summary>
        /// Json.NET calls this parameterless constructor before it populates the object, so a JSON
        /// member without the 'физЛицо' key comes back with IsPerson still true; a key set to false
        /// overrides it.
        /// </summary>
        public VoteMember()
        {
            IsPerson = true;
        }
    }
}
