/*
 * Carries an error code, its details and an integer position for DataContract serialization.
 */
using System.Runtime.Serialization;

namespace OBVEVO.Analytics.RussianPost.Models
{
    [DataContract]
    public class errorsBatch
    {
        /// <summary>
        /// Name supplies hyphenated keys, which C# property names cannot hold.
        /// </summary>
        [DataMember(Name = "error-code")]
        public string error_code { get; set; }

        [DataMember(Name = "error-details")]
        public string error_details { get; set; }

        [DataMember(Name = "position")]
        public int position { get; set; }

    }
}
