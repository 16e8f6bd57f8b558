namespace OBVEVO.Domain.Manager.ManagerData
{
    using Newtonsoft.Json;

    /// <summary>
    /// Класс описывает адрес, который пришел из сервиса manager.
    /// </summary>
    public class ManagerAddress
    {
        /// <summary>
        /// Почтовый индекс
        /// </summary>
        private string _postIndex;

        /// <summary>
        /// Обьект с полями о субъекте
        /// </summary>
        private ManagerAddressField _subject;

        /// <summary>
        /// Обьект с полями о районе
        /// </summary>
        private ManagerAddressField _area;

        /// <summary>
        /// Обьект с полями о городе
        /// </summary>
        private ManagerAddressField _city;

        /// <summary>
        /// Обьект с полями улице
        /// </summary>
        private ManagerAddressField _street;

        /// <summary>
        /// Номер дома
        /// </summary>
        private string _house;

        /// <summary>
        /// Номер корпуса
        /// </summary>
        private string _building;

        /// <summary>
        /// Номер квартиры
        /// </summary>
        private string _housing;

        /// <summary>
        /// Полный адрес
        /// </summary>
        private string _addressString;

        /// <summary>
        /// Почтовый индекс
        /// </summary>
        [JsonProperty("индекс")]
        public string PostIndex
        {
            // The key is the lowercase Cyrillic "индекс". ManagerAddressPart uses capitalized
            // keys, so the two classes are not interchangeable for serialization.
            get => this._postIndex;
            set => this._postIndex = value;
        }

        /// <summary>
        /// Обьект с полями о субъекте
        /// </summary>
        [JsonProperty("субъект")]
        public ManagerAddressField Subject
        {
            // Subject, Area, City and Street are nested id/text objects, not strings. Any of them
            // is null when the key is missing or null in the response.
            get => this._subject;
            set => this._subject = value;
        }

        /// <summary>
        /// Обьект с полями о районе
        /// </summary>
        [JsonProperty("район")]
        public ManagerAddressField Area
        {
            // Null when the response omits "район". Read Text only after a null check.
            get => this._area;
            set => this._area = value;
        }

        /// <summary>
        /// Обьект с полями о городе
        /// </summary>
        [JsonProperty("город")]
        public ManagerAddressField City
        {
            // The city is an id/text pair. Use Text for display and Id for lookups.
            get => this._city;
            set => this._city = value;
        }

        /// <summary>
        /// Обьект с полями улице
        /// </summary>
        [JsonProperty("улица")]
        public ManagerAddressField Street
        {
            // The street is also an id/text pair, unlike the plain string Street in
            // ManagerAddressPart and SroAddress.
            get => this._street;
            set => this._street = value;
        }

        /// <summary>
        /// Номер дома
        /// </summary>
        [JsonProperty("дом")]
        public string House
        {
            // House, building and apartment numbers are strings, so values such as "12А" pass
            // through unchanged.
            get => this._house;
            set => this._house = value;
        }

        /// <summary>
        /// Номер корпуса
        /// </summary>
        [JsonProperty("корпус")]
        public string Building
        {
            // The property name Building maps to "корпус".
            get => this._building;
            set => this._building = value;
        }

        /// <summary>
        /// Номер квартиры
        /// </summary>
        [JsonProperty("квартира")]
        public string Housing
        {
            // Housing maps to "квартира" (apartment). The names do not match the Russian terms one
            // to one, so map by key, not by property name.
            get => this._housing;
            set => this._housing = value;
        }

        /// <summary>
        /// Полный адрес
        /// </summary>
        [JsonProperty("полныйАдрес")]
        public string AddressString
        {
            // The full address arrives as a separate string. It is not built from the parts above,
            // so it can disagree with them.
            get => this._addressString;
            set => this._addressString = value;
        }
    }
}
