using Newtonsoft.Json;

namespace OBVEVO.Domain.Debtor.DebtorData
{
    /// <summary>
    /// Класс хранения паспортных данных
    /// </summary>
    public class DebtorPassport
    {
        /// <summary>
        /// Серия паспорта
        /// </summary>
        [JsonProperty("серия")]
        public string Serial { get; set; }
        /// <summary>
        /// Номер паспорта
        /// </summary>
        [JsonProperty("номер")]
        public string Number { get; set; }
        /// <summary>
        /// Кем выдан
        /// </summary>
        [JsonProperty("выдан")]
        public string GivenBy { get; set; }
        /// <summary>
        /// Код подразделения
        /// </summary>
        [JsonProperty("код")]
        public string GivenCode { get; set; }
        /// <summary>
        /// Дата выдачи
        /// </summary>
        [JsonProperty("дата")]
        public string GivenDate { get; set; }
    }
}
