/*
 * Data contract grouping one of each diagnostic model into a single serializable object. With
 * DataContractSerializer the members serialize under their property names, since no DataMember
 * sets a Name.
 */
using System.Runtime.Serialization;

namespace GARTARO.ServerLicense.DiagnosticModel
{
    [DataContract]
    public class full_info
    {
        [DataMember]
        public processor processor { get; set; }
        
        [DataMember]
        public physical_memory physical_memory { get; set; }
        
        [DataMember]
        public OS OS { get; set; }
        
        [DataMember]
        public hard_drive hard_drive { get; set; }
        
        [DataMember]
        public bd_info bd_info { get; set; }
        
        [DataMember]
        public fm_info fm_info { get; set; }
        
        [DataMember]
        public monitors monitors { get; set; }
    }
}
