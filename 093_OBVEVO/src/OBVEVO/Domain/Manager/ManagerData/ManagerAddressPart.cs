namespace OBVEVO.Domain.Manager.ManagerData
{
    using Newtonsoft.Json;

    /// <summary>
    /// Класс описывает адрес с отдельными блоками, который пришел из сервиса manager.
    /// </summary>
    public class ManagerAddressPart
    {
        /// <summary>
        /// индекс
        /// </summary>
        private string _postIndex;

        /// <summary>
        /// Район
        /// </summary>
        private string _area;

        /// <summary>
        /// Регион
        /// </summary>
        private string _region;

        /// <summary>
        /// Город
        /// </summary>
        private string _city;

        /// <summary>
        /// Улица
        /// </summary>
        private string _street;

        /// <summary>
        /// Дом
        /// </summary>
        private string _house;

        /// <summary>
        /// Корпус
        /// </summary>
        private string _building;

        /// <summary>
        /// Квартира
        /// </summary>
        private string _housing;

        /// <summary>
        /// Полный адрес
        /// </summary>
        private string _addressString;

        /// <summary>
        /// индекс
        /// </summary>
        [JsonProperty("Индекс")]
        public string PostIndex
        {
            // Keys in this class start with a capital letter ("Индекс", "Район" and so on), while
            // AddressString uses lowercase "полныйАдрес". Keep both spellings when editing.
            get => this._postIndex;
            set => this._postIndex = value;
        }

        /// <summary>
        /// Район
        /// </summary>
        [JsonProperty("Район")]
        public string Area
        {
            // All parts are plain strings here. Contrast this with the nested id/text objects in
            // ManagerAddress.
            get => this._area;
            set => this._area = value;
        }

        /// <summary>
        /// Регион
        /// </summary>
        [JsonProperty("Регион")]
        public string Region
        {
            // Region appears only in this class. ManagerAddress carries the region as Subject.
            get => this._region;
            set => this._region = value;
        }

        /// <summary>
        /// Город
        /// </summary>
        [JsonProperty("Город")]
        public string City
        {
            // Null when the response has no "Город" key.
            get => this._city;
            set => this._city = value;
        }

        /// <summary>
        /// Улица
        /// </summary>
        [JsonProperty("Улица")]
        public string Street
        {
            // The street is held as a plain string.
            get => this._street;
            set => this._street = value;
        }

        /// <summary>
        /// Дом
        /// </summary>
        [JsonProperty("Дом")]
        public string House
        {
            // The house number is a string, so letters and fractions are preserved.
            get => this._house;
            set => this._house = value;
        }

        /// <summary>
        /// Корпус
        /// </summary>
        [JsonProperty("Корпус")]
        public string Building
        {
            // Building maps to "Корпус".
            get => this._building;
            set => this._building = value;
        }

        /// <summary>
        /// Квартира
        /// </summary>
        [JsonProperty("Квартира")]
        public string Housing
        {
            // Housing maps to "Квартира".
            get => this._housing;
            set => this._housing = value;
        }

        /// <summary>
        /// Полный адрес
        /// </summary>
        [JsonProperty("полныйАдрес")]
        public string AddressString
        {
            // Lowercase key, unlike the other keys in this class. The full string is independent
            // of the parts.
            get => this._addressString;
            set => this._addressString = value;
        }
    }
}
