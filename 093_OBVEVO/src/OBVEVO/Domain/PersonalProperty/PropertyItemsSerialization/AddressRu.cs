namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
    using Newtonsoft.Json;
    /// <summary>
    /// Адрес на русском
    /// </summary>
    public class AddressRu
    {
        /// <summary>
        /// ACB/FIAS Регион
        /// </summary>
        [JsonProperty("Регион")]
        public string Region { get; set; }

        /// <summary>
        /// ACB/FIAS Район
        /// </summary>
        [JsonProperty("Район")]
        public string Area { get; set; }

        /// <summary>
        /// ACB/FIAS Город
        /// </summary>
        [JsonProperty("Город")]
        public string City { get; set; }

        /// <summary>
        /// ACB/FIAS Улица
        /// </summary>
        [JsonProperty("Улица")]
        public string Street { get; set; }

        /// <summary>
        /// Номер дома
        /// </summary>
        [JsonProperty("Дом")]
        public string HouseNumber { get; set; }

        /// <summary>
        /// Корпус
        /// </summary>
        [JsonProperty("Корпус")]
        public string KorpusNumber { get; set; }

        /// <summary>
        /// Номер квартиры
        /// </summary>
        [JsonProperty("Квартира")]
        public string FlatNumber { get; set; }

        /// <summary>
        /// Почтовый индекс
        /// </summary>
        [JsonProperty("Индекс")]
        public string PostIndex { get; set; }

        /// <summary>
        /// Полный адрес
        /// </summary>
        [JsonProperty("полныйАдрес")]
        public string FullAddress { get; set; }
    }
}
