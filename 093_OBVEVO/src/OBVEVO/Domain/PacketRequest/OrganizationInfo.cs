using Newtonsoft.Json;
using OBVEVO.Domain.Declension;

namespace OBVEVO.Domain.PacketRequest
{
    /// <summary>
    /// Dates and the declension types are absent here: the organisation's names exist in a single
    /// form only, unlike persons and the self-regulating body, which carry all cases.
    /// </summary>
    public class OrganizationInfo
    {
        /// <summary>
        /// Заголовок
        /// </summary>
        [JsonProperty("title")]
        public string Title { get; set; }
        /// <summary>
        /// Сокращенный заголовок
        /// </summary>
        [JsonProperty("shortTitle")]
        public string ShortTitle { get; set; }
        /// <summary>
        /// адрес
        /// </summary>
        [JsonProperty("address")]
        public string Address { get; set; }
        /// <summary>
        /// GUID ЕГРЮЛ (если в ЕГРЮЛ был найден, то есть был задан ЕГРЮЛ)
        /// </summary>
        [JsonProperty("uid")]
        public string UID { get; set; }
        /// <summary>
        /// ИНН
        /// </summary>
        [JsonProperty("inn")]
        public string INN { get; set; }
        /// <summary>
        /// ОГРН
        /// </summary>
        [JsonProperty("ogrn")]
        public string OGRN { get; set; }
        /// <summary>
        /// Признак, что организация - ИП
        /// </summary>
        [JsonProperty("isPerson")]
        public bool IsPerson { get; set; }
        
    }
}
