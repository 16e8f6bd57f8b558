using Newtonsoft.Json;

namespace OBVEVO.Domain.Debtor.DebtorData
{
    /// <summary>
    /// JSON keys are fixed Cyrillic words and must match the exchanged data exactly; renaming a C#
    /// property does not change the key.
    /// </summary>
    public class DebtorAddress
    {
        /// <summary>
        /// Индекс.
        /// </summary>
        [JsonProperty("индекс")]
        public string PostIndex { get; set; }

        /// <summary>
        /// Регион.
        /// </summary>
        [JsonProperty("субъект")]
        public DebtorAddressField Subject { get; set; }

        /// <summary>
        /// Район.
        /// </summary>
        [JsonProperty("район")]
        public DebtorAddressField Area { get; set; }

        /// <summary>
        /// Город.
        /// </summary>
        [JsonProperty("город")]
        public DebtorAddressField City { get; set; }

        /// <summary>
        /// Улица.
        /// </summary>
        [JsonProperty("улица")]
        public DebtorAddressField Street { get; set; }

        /// <summary>
        /// Дом.
        /// </summary>
        [JsonProperty("дом")]
        public string House { get; set; }

        /// <summary>
        /// Корпус.
        /// </summary>
        [JsonProperty("корпус")]
        public string Building { get; set; }

        /// <summary>
        /// Офис/кв.
        /// </summary>
        [JsonProperty("квартира")]
        public string Housing { get; set; }

        /// <summary>
        /// Строка содержащая полный адрес 
        /// </summary>
        [JsonProperty("полныйАдрес")]
        public string AddressString { get; set; }
    }
}
