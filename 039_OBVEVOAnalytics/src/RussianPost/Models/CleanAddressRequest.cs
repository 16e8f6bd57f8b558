/*
 * Request body for address cleaning that pairs an id with the raw address text, serialized under
 * the keys id and original-address.
 */
using System.Runtime.Serialization;

namespace OBVEVO.Analytics.RussianPost.Models
{
    [DataContract]
    public class CleanAddressRequest
    {
        /// <summary>
        /// Keeps no-argument construction available, which declaring the two-argument constructor
        /// would otherwise remove.
        /// </summary>
        public CleanAddressRequest()
        {
        }

        public CleanAddressRequest(string id, string original_address)
        {
            this.id = id;
            this.original_address = original_address;
        }

        [DataMember(Name = "id")] public string id { get; set; }

        [DataMember(Name = "original-address")]
        public string original_address { get; set; }
    }
}
