/*
 * Data contract for operating system details. All members are strings, and
 * latest_version_framework is empty when no framework version was recognized.
 */
using System.Runtime.Serialization;

namespace GARTARO.ServerLicense.DiagnosticModel
{
    [DataContract]
    public class OS
    {
        [DataMember]
        public string name { get; set; }

        [DataMember]
        public string friendly_name { get; set; }

        [DataMember]
        public string minor_version { get; set; }

        [DataMember]
        public string major_version { get; set; }

        [DataMember]
        public string latest_version_framework { get; set; }
    }
}
