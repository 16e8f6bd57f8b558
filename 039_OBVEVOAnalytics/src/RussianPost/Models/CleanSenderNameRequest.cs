/*
 * Request body for cleaning a full name that pairs an id with the raw text under the keys id and
 * original-fio.
 */
using System.Runtime.Serialization;

namespace OBVEVO.Analytics.RussianPost.Models
{
    [DataContract]
    public class CleanSenderNameRequest
    {
        /// <summary>
        /// Kept so no-argument construction still works beside the two-argument constructor.
        /// </summary>
        public CleanSenderNameRequest()
        {
        }

        public CleanSenderNameRequest(string id, string original_fio)
        {
            this.id = id;
            this.original_fio = original_fio;
        }

        [DataMember(Name = "id")] public string id { get; set; }

        [DataMember(Name = "original-fio")]
        public string original_fio { get; set; }
    }
}
