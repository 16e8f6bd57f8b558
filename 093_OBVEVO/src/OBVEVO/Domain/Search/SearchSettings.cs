using Newtonsoft.Json;

namespace OBVEVO.Domain.Search
{
    /// <summary>
    /// Search service settings. Only MimelioServer is excluded from JSON.
    /// </summary>
    public class SearchSettings
    {
        private string _token;

        /// <summary>
        /// The token is serialized with the other settings, so it appears wherever these settings
        /// are stored.
        /// </summary>
        [JsonProperty("token")]
        public string Token { get { return _token; } set { _token = value; } }

        private string _searchUrl;

        [JsonProperty("searchUrl")]
        public string SearchUrl { get { return _searchUrl; } set { _searchUrl = value; } }

        /// <summary>
        /// Both flags default to false, so settings without these keys leave support and search
        /// disabled.
        /// </summary>
        private bool _supportIsActive = false;

        /// <summary>
        /// Возможна ли работа с адресом поддержки
        /// </summary>
        [JsonProperty("supportIsActive")]
        public bool SupportIsActive { get { return _supportIsActive; } set { _supportIsActive = value; } }

        private bool _searchAvailable = false;

        /// <summary>
        /// Есть ли возможность выполнения поиска.
        /// </summary>
        [JsonProperty("searchAvailable")]
        public bool SearchAvailable { get { return _searchAvailable; } set { _searchAvailable = value; } }

        /// <summary>
        /// Kept as a string, so no format is enforced.
        /// </summary>
        private string _version;

        /// <summary>
        /// Версия адреса поиска
        /// </summary>
        [JsonProperty("version")]
        public string Version { get { return _version; } set { _version = value; } }

        /// <summary>
        /// Адрес сервера для формирования пользовательского ID 
        /// </summary>
        [JsonIgnore]
        public string MimelioServer { get; set; }
    }
}
