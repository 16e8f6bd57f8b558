/*
 * Data contract for database file details. The sizes carry a " Mb" suffix, and backup_create is
 * passed through from the caller unchanged.
 */
using System.Runtime.Serialization;

namespace GARTARO.ServerLicense.DiagnosticModel
{
    [DataContract]
    public class bd_info
    {
        [DataMember]
        public string bd_create { get; set; }

        [DataMember]
        public string backup_create { get; set; }

        [DataMember]
        public string bd_size { get; set; }

        [DataMember]
        public string free_size_disk { get; set; }
    }
}
