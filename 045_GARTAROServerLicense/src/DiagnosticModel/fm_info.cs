/*
 * Data contract for a directory's creation time, total size and drive free space, with the sizes
 * ending in " Mb".
 */
using System.Runtime.Serialization;

namespace GARTARO.ServerLicense.DiagnosticModel
{
    [DataContract]
    public class fm_info
    {
        [DataMember]
        public string fm_create { get; set; }

        [DataMember]
        public string fm_size { get; set; }

        [DataMember]
        public string free_size_disk { get; set; }

    }
}
