using Newtonsoft.Json;
using OBVEVO.Domain.CreditorMeetings.Member;

namespace OBVEVO.Domain.CreditorMeetings.Info
{
    /// <summary>
    /// Типизированный адрес арестованного имущества или Адрес проведения собрания
    /// </summary>
    public class TypedAddress
    {
        /// <summary>
        /// Groups a free type label with a structured MemberAddress under the keys typeName and
        /// address.
        /// </summary>
        [JsonProperty(PropertyName = "typeName")]
        public string TypeName { set; get; }
        [JsonProperty(PropertyName = "address")]
        public MemberAddress Address { set; get; }
    }
}
