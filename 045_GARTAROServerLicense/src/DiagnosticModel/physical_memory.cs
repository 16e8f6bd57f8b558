/*
 * Data contract holding one memory capacity string, such as "8192MB".
 */
using System.Runtime.Serialization;

namespace GARTARO.ServerLicense.DiagnosticModel
{
    [DataContract]
    public class physical_memory
    {
        [DataMember]
        public string capacity { get; set; }
    }
}
