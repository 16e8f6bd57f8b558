using Newtonsoft.Json;

namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
    /// <summary>
    /// Описание адреса объекта на русском языке
    /// </summary>
    public class AddressRu
    {
        /// <summary>
        /// Регион
        /// </summary>
        [JsonProperty("Регион")]
        public string Region { get; set; }

        /// <summary>
        /// Район
        /// </summary>
        [JsonProperty("Район")]
        public string Area { get; set; }

        /// <summary>
        /// Город
        /// </summary>
        [JsonProperty("Город")]
        public string City { get; set; }

        /// <summary>
        /// Улица
        /// </summary>
        [JsonProperty("Улица")]
        public string Street { get; set; }

        /// <summary>
        /// Номер дома
        /// </summary>
        [JsonProperty("Дом")]
        public string HouseNumber { get; set; }

        /// <summary>
        /// Номер корпуса
        /// </summary>
        [JsonProperty("Корпус")]
        public string KorpusNumber { get; set; }

        /// <summary>
        /// Номер квартиры
        /// </summary>
        [JsonProperty("Квартира")]
        public string FlatNumber { get; set; }
        /// <summary>
        /// Индекс
        /// </summary>
        [JsonProperty("Индекс")] 
        public string PostIndex { get; set; }

        /// <summary>
        /// Полная строка адреса
        /// </summary>
        [JsonProperty("полныйАдрес")]
        public string FullAddress { get; set; }
    }
}
