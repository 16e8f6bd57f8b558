using Newtonsoft.Json;
using OBVEVO.Domain.PacketRequest;

namespace OBVEVO.Domain.PacketRequest
{
    /// <summary>
    /// Класс со сведениями по запросу супругов должника в ЗАГС
    /// </summary>
    public class DebtorSpousePacketRequestInfo : PacketRequestInfo
    {
        /// <summary>
        /// Супруги
        /// </summary>
        [JsonProperty("spouses")]
        public SpouseInfo[] Spouses
        {
            // Serialized under "spouses"; nothing here sets the array, so it stays null until
            // filled or deserialized.
            get;
            set;
        }

        /// <summary>
        /// Только супруги
        /// </summary>
        [JsonProperty("isOnlySpouses")]
        public bool IsOnlySpouses
        {
            // Serialized as "isOnlySpouses" and false unless set, since it has no initializer.
            get;
            set;
        }
    }
}
