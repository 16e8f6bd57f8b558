using Newtonsoft.Json;

namespace OBVEVO.Domain.Manager
{
    /// <summary>
    /// Информация по управляющему для веса в системе Еmail, Lead, Kontur, Прочее
    /// </summary>
    public class ManagerELKInfo
    {
        /// <summary>
        /// Признак, что по данному управляющему есть данные
        /// </summary>
        [JsonProperty("hasData")]
        public bool HasData { get; set; }

        /// <summary>
        /// Email
        /// </summary>
        [JsonProperty("email")]
        public string Email { get; set;  }

        /// <summary>
        /// Телефон
        /// </summary>
        [JsonProperty("phone")]
        public string Phone { get; set; }
    }
}
