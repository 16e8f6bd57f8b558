/*
 * Data contract for a check-in reply: an error-code string and the f103-sent flag, each under its
 * hyphenated wire key.
 */
using System.Runtime.Serialization;

namespace OBVEVO.Analytics.RussianPost.Models
{
    [DataContract]
    public class CheckinResponse
    {
        [DataMember(Name = "error-code")] public string error_code { get; set; }

        [DataMember(Name = "f103-sent")] public bool f103_sent { get; set; }
    }
}
