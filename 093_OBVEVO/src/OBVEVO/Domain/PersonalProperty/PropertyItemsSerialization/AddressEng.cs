namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
    using Newtonsoft.Json;
    /// <summary>
    /// Адрес на английском
    /// </summary>
    public class AddressEng
    {
        /// <summary>
        /// ACB/FIAS Страна
        /// </summary>
        [JsonProperty("Country")]
        public AddressField Country { get; set; }

        /// <summary>
        /// ACB/FIAS Регион
        /// </summary>
        [JsonProperty("Region")]
        public AddressField Region { get; set; }

        /// <summary>
        /// ACB/FIAS Район
        /// </summary>
        [JsonProperty("Area")]
        public AddressField Area { get; set; }

        /// <summary>
        /// ACB/FIAS Город
        /// </summary>
        [JsonProperty("City")]
        public AddressField City { get; set; }

        /// <summary>
        /// ACB/FIAS Населенный пункт
        /// </summary>
        [JsonProperty("Town")]
        public AddressField Town { get; set; }

        /// <summary>
        /// ACB/FIAS Улица
        /// </summary>
        [JsonProperty("Street")]
        public AddressField Street { get; set; }

        /// <summary>
        /// Номер дома
        /// </summary>
        [JsonProperty("HouseNumber")]
        public string HouseNumber { get; set; }

        /// <summary>
        /// Корпус
        /// </summary>
        [JsonProperty("KorpusNumber")]
        public string KorpusNumber { get; set; }

        /// <summary>
        /// Номер квартиры
        /// </summary>
        [JsonProperty("FlatNumber")]
        public string FlatNumber { get; set; }

        /// <summary>
        /// Полный адрес
        /// </summary>
        [JsonProperty("text")]
        public string FullAddress { get; set; }

        /// <summary>
        /// Конструктор класса <see cref="AddressEng"/>
        /// </summary>
        public AddressEng()
        {
            // Every address part starts non-null so code reading Country.Text, Street.Id and so on
            // needs no null checks on a fresh object; deserialized JSON may still overwrite them
            // with null.
            this.Country = new AddressField();
            this.Region = new AddressField();
            this.Area = new AddressField();
            this.City = new AddressField();
            this.Town = new AddressField();
            this.Street = new AddressField();
            this.HouseNumber = string.Empty;
            this.KorpusNumber = string.Empty;
            this.FlatNumber = string.Empty;
            // FullAddress maps to the JSON key "text", the same key AddressField uses for its own
            // Text.
            this.FullAddress = string.Empty;
        }
    }
}
