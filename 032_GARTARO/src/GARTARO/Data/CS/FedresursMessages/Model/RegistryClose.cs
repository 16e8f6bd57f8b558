using Newtonsoft.Json;

namespace GARTARO.Data.CS.FedresursMessages.Model
{
    /// <summary>
    /// Дата закрытия реестра
    /// </summary>
    public class RegistryClose
    {
        /// <summary>
        /// Дата
        /// </summary>
        [JsonProperty("date")]
        public string Date { get; set; }
    }
}
