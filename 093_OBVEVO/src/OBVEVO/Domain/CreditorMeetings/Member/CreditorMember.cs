/*
 * JSON shape of a creditor in a meeting vote, extending VoteMember with the claim sum, co-creditor
 * data, representative details, formatted sums, vote percentages and registration time. Most
 * optional members carry NullValueHandling and DefaultValueHandling Ignore, so when serializing, a
 * null string, array or bool? is left out of the output instead of being written as null.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.CreditorMeetings.Claim;
using OBVEVO.Domain.CreditorMeetings.Converters;
using System;

namespace OBVEVO.Domain.CreditorMeetings.Member
{
    public class CreditorMember : VoteMember
    {
        /// <summary>
        /// Read and written through NonObjectToObjectConverter&lt;ClaimSum&gt; rather than default
        /// object handling; with no ignore settings, a null sum is still written as null.
        /// </summary>
        [JsonProperty("требованияСумма")]
        [JsonConverter(typeof(NonObjectToObjectConverter<ClaimSum>))]
        public ClaimSum ClaimSum { get; set; }
        /// <summary>
        /// Plain bool with no ignore settings, so false is always written out.
        /// </summary>
        [JsonProperty("isCoCreditors")]
        public bool IsCoCreditors { get; set; }
        [JsonProperty("idСовместныхТребований", NullValueHandling = NullValueHandling.Ignore, DefaultValueHandling = DefaultValueHandling.Ignore)]
        public Guid[] JointClaimId { get; set; }
        [JsonProperty("ФИОПредставителя", NullValueHandling = NullValueHandling.Ignore, DefaultValueHandling = DefaultValueHandling.Ignore)]
		public string RepresentativeName { get; set; }
        [JsonProperty("реквизитыДокумента", NullValueHandling = NullValueHandling.Ignore, DefaultValueHandling = DefaultValueHandling.Ignore)]
		public string Document { get; set; }
        [JsonProperty("representativeId", NullValueHandling = NullValueHandling.Ignore, DefaultValueHandling = DefaultValueHandling.Ignore)]
		public string RepresentativeId { get; set; }
        [JsonProperty("требованияСуммаФорматированная", NullValueHandling = NullValueHandling.Ignore, DefaultValueHandling = DefaultValueHandling.Ignore)]
		public string ClaimSumFormat { get; set; }
        [JsonProperty("требованияСуммаЗалоговаяФорматированная", NullValueHandling = NullValueHandling.Ignore, DefaultValueHandling = DefaultValueHandling.Ignore)]
		public string ClaimSumMortgageFormat { get; set; }
        [JsonProperty("arrayType", NullValueHandling = NullValueHandling.Ignore, DefaultValueHandling = DefaultValueHandling.Ignore)]
		public string ArrayType { get; set; }
        /// <summary>
        /// The default of bool? is null, so DefaultValueHandling.Ignore drops only null here; an
        /// explicit false is still serialized.
        /// </summary>
        [JsonProperty("уведомления", NullValueHandling = NullValueHandling.Ignore, DefaultValueHandling = DefaultValueHandling.Ignore)]
		public bool? IsNotification { get; set; }
        [JsonProperty("процентОтПрисутсвующих", NullValueHandling = NullValueHandling.Ignore, DefaultValueHandling = DefaultValueHandling.Ignore)]
		public string PresentPersent { get; set; }
        [JsonProperty("процентОтРеестра", NullValueHandling = NullValueHandling.Ignore, DefaultValueHandling = DefaultValueHandling.Ignore)]
		public string RegistryPersent { get; set; }
        [JsonProperty("времяРегистрации", NullValueHandling = NullValueHandling.Ignore, DefaultValueHandling = DefaultValueHandling.Ignore)]
        public string RegistrationTime { get; set; }
    }
}
