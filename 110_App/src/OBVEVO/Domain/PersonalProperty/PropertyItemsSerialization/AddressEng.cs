using Newtonsoft.Json;

namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
    /// <summary>
    /// Address whose JSON keys are English names; each part except the numbers is an id plus text.
    /// </summary>
    public class AddressEng
    {
        /// <summary>
        /// Страна
        /// </summary>
        [JsonProperty("Country")]
        public AddressField Country { get; set; }

        /// <summary>
        /// Регион
        /// </summary>
        [JsonProperty("Region")]
        public AddressField Region { get; set; }

        /// <summary>
        /// Район
        /// </summary>
        [JsonProperty("Area")]
        public AddressField Area { get; set; }

        /// <summary>
        /// Город
        /// </summary>
        [JsonProperty("City")]
        public AddressField City { get; set; }

        /// <summary>
        /// Село
        /// </summary>
        [JsonProperty("Town")]
        public AddressField Town { get; set; }

        /// <summary>
        /// Улица
        /// </summary>
        [JsonProperty("Street")]
        public AddressField Street { get; set; }

        /// <summary>
        /// Номер дома
        /// </summary>
        [JsonProperty("HouseNumber")]
        public string HouseNumber { get; set; }

        /// <summary>
        /// Номер корпуса
        /// </summary>
        [JsonProperty("KorpusNumber")]
        public string KorpusNumber { get; set; }

        /// <summary>
        /// Номер квартиры
        /// </summary>
        [JsonProperty("FlatNumber")]
        public string FlatNumber { get; set; }

        /// <summary>
        /// Полная строка адреса
        /// </summary>
        [JsonProperty("text")]
        public string FullAddress { get; set; }

        /// <summary>
        /// конструктор класса
        /// </summary>
        public AddressEng()
        {
            // Every part is created, so code reading Address.City.Text finds no null after
            // construction.
            Country = new AddressField();
            Region = new AddressField();
            Area = new AddressField();
            City = new AddressField();
            Town = new AddressField();
            Street = new AddressField();

            HouseNumber = string.Empty;
            KorpusNumber = string.Empty;
            FlatNumber = string.Empty;
            FullAddress = string.Empty;
        }

    }
}
