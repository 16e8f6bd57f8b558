using Newtonsoft.Json;
namespace GARTARO.Data.CS.FedresursMessages.Model
{
    /// <summary>
    /// СРО управляющего
    /// </summary>
    public class ManagerSRO
    {
        /// <summary>
        /// Наименование (в именительном падеже)
        /// </summary>
        [JsonProperty("title")]
        public string Title { get; set; }
        /// <summary>
        /// ИНН
        /// </summary>
        [JsonProperty("inn")]
        public string Inn { get; set; }
        /// <summary>
        /// ОГРН
        /// </summary>
        [JsonProperty("ogrn")]
        public string Ogrn { get; set; }
        /// <summary>
        /// Адрес
        /// </summary>
        [JsonProperty("address")]
        public string Address { get; set; }
    }
}
