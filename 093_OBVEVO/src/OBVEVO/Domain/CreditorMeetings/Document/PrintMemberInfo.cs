/*
 * Carries a member's id, type name, full name and address for printing, under lower-case JSON
 * keys.
 */
using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.CreditorMeetings.Document
{
    /// <summary>
    /// Информация для печати об участнике собрания.
    /// </summary>
    public class PrintMemberInfo
    {
        [JsonProperty(PropertyName = "id")]
        public Guid Id { get; set; }
        [JsonProperty(PropertyName = "type")]
        public string TypeName { get; set; }
        /// <summary>
        /// IgnoreAndPopulate omits a null name when writing and leaves it null when the key is
        /// missing; address behaves the same.
        /// </summary>
        [JsonProperty(PropertyName = "fullName", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate)]
        public string FullName { get; set; }
        [JsonProperty(PropertyName = "address", DefaultValueHandling = DefaultValueHandling.IgnoreAndPopulate)]
        public string Address { get; set; }
    }
}
