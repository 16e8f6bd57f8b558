using Newtonsoft.Json;

namespace qualavik.obledor.Model
{
    /// <summary>
    /// Информация электронного ключа для вывода в интерфейсе
    /// </summary>
    public class ElkInfoModel
    {
        /// <summary>
        /// Есть ли сертификат
        /// </summary>
        [JsonProperty("hasData")]
        public bool HasData { get; set; }

        /// <summary>
        /// Электронная почта
        /// </summary>
        [JsonProperty("email")]
        public string Email { get; set; }

        /// <summary>
        /// Телефон
        /// </summary>
        [JsonProperty("phone")]
        public string Phone { get; set; }
    }
}
