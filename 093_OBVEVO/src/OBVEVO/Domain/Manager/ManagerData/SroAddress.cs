namespace OBVEVO.Domain.Manager.ManagerData
{
    using Newtonsoft.Json;

    /// <summary>
    /// Класс описывает адрес, который пришел из сервиса manager.
    /// </summary>
    public class SroAddress
    {
        /// <summary>
        /// Почтовый индекс
        /// </summary>
        private string _postIndex;

        /// <summary>
        /// Область
        /// </summary>
        private string _subject;

        /// <summary>
        /// Город
        /// </summary>
        private string _city;

        /// <summary>
        /// Улица
        /// </summary>
        private string _street;

        /// <summary>
        /// Почтовый индекс
        /// </summary>
        [JsonProperty("index")]
        public string PostIndex
        {
            // The postcode under "index".
            get => this._postIndex;
            set => this._postIndex = value;
        }

        /// <summary>
        /// Область
        /// </summary>
        [JsonProperty("subject")]
        public string Subject
        {
            // Maps to "subject".
            get => this._subject;
            set => this._subject = value;
        }

        /// <summary>
        /// Город
        /// </summary>
        [JsonProperty("locality")]
        public string City
        {
            // City maps to "locality".
            get => this._city;
            set => this._city = value;
        }

        /// <summary>
        /// Улица
        /// </summary>
        [JsonProperty("address")]
        public string Street
        {
            // Street maps to the "address" key, which holds the street line, not a full address.
            get => this._street;
            set => this._street = value;
        }
    }
}
