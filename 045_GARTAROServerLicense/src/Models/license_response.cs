using System.Runtime.Serialization;
using System.Runtime.Serialization.Json;
using Newtonsoft.Json;
using log4net;
using OBVEVO.Common;

namespace GARTARO.ServerLicense.Models
{
    /// <summary>
    /// DTO с ответом от сервера, на запрос о регистрации.
    /// </summary>
    [DataContract]
    public class license_response
    {
        /// <summary>
        /// A non-empty error or error_type marks a failed request; the licence fields are then not
        /// expected.
        /// </summary>
        public license_response() { }
        [DataMember]
        public string error { get; set; }

        [DataMember]
        public string error_type { get; set; }

        /// <summary>
        /// Gets or sets contract num
        /// </summary>
        [DataMember]
        public string contract_number { get; set; }

        /// <summary>
        /// Gets or sets конверт с лицензией
        /// </summary>
        [DataMember]
        public license_envelope license_envelope{get;set;}

        /// <summary>
        /// Gets or sets распакованная лицензия
        /// </summary>
        [DataMember]
        public license_unpacked license_unpacked { get; set; }

        public void BlockObfuscator() { }
    }
}
