using System;
using Newtonsoft.Json;

namespace OBVEVO.Domain.CreditorMeetings.Member
{
    /// <summary>
    /// Участник собрания с правами на голосование.
    /// </summary>
    public class VoteMember: NotifyMember
    {
        [JsonProperty(PropertyName = "правоГолоса")]
        public bool CanVote { set; get; }
        [JsonProperty(PropertyName = "зарегистрирован")]
        public bool IsRegistred { set; get; }
        [JsonProperty(PropertyName = "физЛицо")]
        public bool IsPerson { set; get; }

        // The contact's card as the lookup of meeting participants shows it (ContactDS columns of
        // the same names); the creditor-change window reads them back.
        public bool EditMode { set; get; }
        public bool IgnoreMeetingState { set; get; }
        public string ContactName { set; get; }
        public string TypePerson { set; get; }
        public bool IsLiveWell { set; get; }
        public string UseOrgName { set; get; }
        public DateTime? BornDate { set; get; }
        public bool? GenderSex { set; get; }
        public string LegalAdress { set; get; }
        public string ActualAdress { set; get; }
        public string PostAdress { set; get; }
        public string BankRekv { set; get; }
        public string PassportName { set; get; }
        public string PassportSeries { set; get; }
        public string PassportNumber { set; get; }
        public DateTime? PassportDate { set; get; }
        public string PassportCodeDivision { set; get; }
        public string PassportIssued { set; get; }
        public string VotMeeting { set; get; }
        public string VotRealEmail { set; get; }
        public string VotRepr { set; get; }
        public string VotReprName { set; get; }
        public string VotReprLink { set; get; }
        public string VotInn { set; get; }
        public string VotSnils { set; get; }
        public string VotOgrn { set; get; }
        public Guid? OsnExtId { set; get; }
        public string OsnRepresentitiveName { set; get; }
        public string OsnRepresentitiveNameG { set; get; }
        public bool? OsnIsGroupManagement { set; get; }
        public bool? OsnIsOwnerUd { set; get; }
        public bool? OsnIsPartOwner { set; get; }
        public string OsnReprLink { set; get; }
        public string OsnRepresentitiveOrgName { set; get; }
        public string OsnRepresentivePhone { set; get; }
        public string OsnRepresentiveEmail { set; get; }
        public byte? OsnIsAdvocate { set; get; }
        public string OsnCity { set; get; }
        public Guid? OsnGuid { set; get; }

        /// <summary>
        /// Each new VoteMember starts as a natural person; a payload without физЛицо keeps this
        /// true rather than the bool default.
        /// </summary>
        public VoteMember()
        {
            IsPerson = true;
        }
    }
}
