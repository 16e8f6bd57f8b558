/*
 * Data contract for a disk's model, interface type and serial number, all held as strings.
 */
using System.Runtime.Serialization;

namespace GARTARO.ServerLicense.DiagnosticModel
{
    [DataContract]
    public class hard_drive
    {
        [DataMember]
        public string model { get; set; }

        [DataMember]
        public string interface_type { get; set; }

        [DataMember]
        public string serial_No { get; set; }
    }
}
