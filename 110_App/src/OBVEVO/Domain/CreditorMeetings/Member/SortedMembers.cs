/*
 * Groups meeting participants by role into creditor and representative arrays, single SRO and
 * Rosreestr entries, and other members. The single entries are read and written through
 * EmptyObjToDefaultObjectConverter. Two properties are kept out of JSON entirely.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.CreditorMeetings.Converters;

namespace OBVEVO.Domain.CreditorMeetings.Member
{
    public class SortedMembers
    {
        /// <summary>
        /// Кредиторы
        /// </summary>
        [JsonProperty("кредиторы")]
        public CreditorMember[] Creditors { get; set; }

        /// <summary>
        /// Представители
        /// </summary>
        [JsonProperty("представители")]
        public CreditorMember[] Representatives { get; set; }

        /// <summary>
        /// Кредитор СРО
        /// </summary>
        [JsonProperty("СРО")]
        [JsonConverter(typeof(EmptyObjToDefaultObjectConverter<CreditorMemberDefaultSerializable>))]
        public CreditorMemberDefaultSerializable SRO { get; set; }

        /// <summary>
        /// Кредитор Росреестр
        /// </summary>
        [JsonProperty("Росреестр")]
        [JsonConverter(typeof(EmptyObjToDefaultObjectConverter<CreditorMemberDefaultSerializable>))]
        public CreditorMemberDefaultSerializable Rosreestr { get; set; }

        /// <summary>
        /// Иные
        /// </summary>
        [JsonProperty("иные")]
        public CreditorMember[] AnyMembers { get; set; }

        /// <summary>
        /// Not serialized, so it holds a value only while code keeps it in memory.
        /// </summary>
        [JsonIgnore]
        public CreditorMember[] CommCreditorsWithoutVote { get; set; }

        /// <summary>
        /// True when any of the four creditor-side slots is non-null. An empty array still counts,
        /// and AnyMembers and CommCreditorsWithoutVote are not checked.
        /// </summary>
        [JsonIgnore]
        public bool HasCreditors { get => Creditors != null || Representatives != null || SRO != null || Rosreestr != null; }
    }
}
