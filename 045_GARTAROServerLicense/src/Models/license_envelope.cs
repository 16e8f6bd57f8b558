using System.Runtime.Serialization;
using System.Xml.Serialization;

using log4net;

namespace GARTARO.ServerLicense.Models
{
    /// <summary>
    /// Конверт с лицензией и её подписью.
    /// </summary>
    [DataContract]
    public class license_envelope
    {
        /// <summary>
        /// The licence text and its signature travel together; the signature applies to the license
        /// string as sent.
        /// </summary>
        public license_envelope() { }

        /// <summary>
        /// Gets or sets лицензия
        /// </summary>
        [DataMember]
        public string license { get; set; }

        /// <summary>
        /// Gets or sets подпись лицензии
        /// </summary>
        [DataMember]
        public string license_signature { get; set; }

        /// <summary>
        /// Gets or sets ошибка
        /// </summary>
        [DataMember]
        public string error { get; set; }

        public void BlockObfuscator() { }
    }
}
