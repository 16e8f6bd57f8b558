/*
 * Serializable pair of encrypted license text and its signature, plus an error string, nested
 * inside license_file.
 */
using System.Runtime.Serialization;

namespace GARTARO.License.GARTAROModels
{
    [DataContract]
    class license_envelope
    {
        [DataMember]
        public string license { get; set; }

        [DataMember]
        public string license_signature { get; set; }

        [DataMember]
        public string error { get; set; }
    }
}
