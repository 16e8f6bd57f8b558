using Newtonsoft.Json;
using OBVEVO.Domain.CreditorMeetings.Converters;
using System;

namespace OBVEVO.Domain.CreditorMeetings.Member
{
    /// <summary>
    /// When treated as a default it is written as an empty array, through DefaultWriteObject.
    /// </summary>
    public class SortedNotifyMembers : IDefaultSerializable, IComparable
    {
        /// <summary>
        /// Кредиторы
        /// </summary>
        [JsonProperty("кредиторы")]
        public ShortNotifyMember[] Creditors { get; set; }

        /// <summary>
        /// Представители
        /// </summary>
        [JsonProperty("представители")]
        public ShortNotifyMember[] Representatives { get; set; }

        /// <summary>
        /// Кредитор СРО
        /// </summary>
        [JsonProperty("СРО")]
        public ShortNotifyMember SRO { get; set; }

        /// <summary>
        /// Суд
        /// </summary>
        [JsonProperty("суд")]
        public ShortNotifyMember Court { get; set; }

        /// <summary>
        /// Кредитор Росреестр
        /// </summary>
        [JsonProperty("Росреестр")]
        public ShortNotifyMember Rosreestr { get; set; }

        /// <summary>
        /// Иные
        /// </summary>
        [JsonProperty("иные")]
        public NotifyMember[] AnyMembers { get; set; }

        [JsonIgnore]
        public object DefaultWriteObject => new object[] { };

        public int CompareTo(object obj)
        {
            var comp = obj as SortedNotifyMembers;

            if (this.Equals(comp)) return 0;
            if (comp == null) return -1;

            // Compares array and object references, not contents, so two equal copies still count
            // as different.
            if (Creditors != comp.Creditors ||
                Representatives != comp.Representatives ||
                SRO != comp.SRO ||
                Court != comp.Court ||
                Rosreestr != comp.Rosreestr ||
                AnyMembers != comp.AnyMembers) {
                return -1;
            }

            return 0;
        }
    }
}
