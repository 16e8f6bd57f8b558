/*
 * Result of name cleaning: echoes id and original-fio and returns surname, name and middle-name
 * with a quality-code. valid is a string, not a bool, so its text must be compared rather than
 * tested as a flag.
 */
using System.Runtime.Serialization;

namespace OBVEVO.Analytics.RussianPost.Models
{
    [DataContract]
    public class CleanSenderNameResponse
    {
        [DataMember(Name = "id")] public string id { get; set; }

        [DataMember(Name = "middle-name")] public string middle_name { get; set; }

        [DataMember(Name = "name")] public string name { get; set; }

        [DataMember(Name = "original-fio")] public string original_fio { get; set; }

        [DataMember(Name = "quality-code")] public string quality_code { get; set; }

        [DataMember(Name = "surname")] public string surname { get; set; }

        [DataMember(Name = "valid")] public string valid { get; set; }
    }
}
