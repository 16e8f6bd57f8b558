/*
 * Data contract with the reported monitor count and per-screen entries; monitor itself carries no
 * serialization attributes.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace GARTARO.ServerLicense.DiagnosticModel
{
    [DataContract]
    public class monitors
    {
        /// <summary>
        /// Set independently of monitors_list, which can end up shorter when the listing fails.
        /// </summary>
        [DataMember]
        public int count { get; set; }

        [DataMember]
        public List<monitor> monitors_list { get; set; }
    }

    public class monitor
    {
        public string name { get; set; }
        
        public bool primary { get; set; }
        
        public string resolution { get; set; }

        public string scale { get; set; }
    }
}
