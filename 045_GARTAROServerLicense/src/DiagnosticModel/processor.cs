/*
 * Data contract for one processor's name, architecture ("x64" or "x86"), manufacturer and clock
 * speed, all held as strings.
 */
using System.Runtime.Serialization;

namespace GARTARO.ServerLicense.DiagnosticModel
{
    [DataContract]
    public class processor
    {
        [DataMember]
        public string name { get; set; }

        [DataMember]
        public string architecture { get; set; }

        [DataMember]
        public string manufacturer { get; set; }

        [DataMember]
        public string clock_speed { get; set; }
    }
}
