using System.Runtime.Serialization;
using System.Xml.Serialization;

using log4net;

namespace GARTARO.ServerLicense.Models
{
    /// <summary>
    /// Настройки работы программы на сервере с лицензией.
    /// </summary>
    [DataContract]
    public class license_params
    {
        /// <summary>
        /// Only [DataMember] properties take part in serialization; this method is not one of them.
        /// </summary>
        public void BlockObfuscator() { }

        public license_params() { }
        [DataMember]
        public bool useIronKey { get; set; }

        /// <summary>
        /// Flags that choose the licence source; they are serialized with the settings.
        /// </summary>
        [DataMember]
        public bool useLicenseFromFile { get; set; }

        /// <summary>
        /// Gets or sets License file active hours
        /// </summary>
        [DataMember]
        public int hoursActiveLicenseFile { get; set; }
    }
}
