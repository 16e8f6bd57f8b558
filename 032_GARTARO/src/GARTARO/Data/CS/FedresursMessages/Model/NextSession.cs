using Newtonsoft.Json;
namespace GARTARO.Data.CS.FedresursMessages.Model
{
    /// <summary>
    /// Объект следующего судебного заседания.
    /// </summary>
    public class NextSession
    {
        /// <summary>
        /// Дата
        /// </summary>
        [JsonProperty("date")]
        public string Date { get; set; }
        /// <summary>
        /// Часы
        /// </summary>
        [JsonProperty("hours")]
        public string Hours { get; set; }
        /// <summary>
        /// Минуты
        /// </summary>
        [JsonProperty("min")]
        public string Min { get; set; }
        /// <summary>
        /// Полный текст из сообщения в ЕФРСБ
        /// </summary>
        [JsonProperty("fullText")]
        public string FullText { get; set; }
    }
}
