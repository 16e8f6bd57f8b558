namespace OBVEVO.Domain.Manager
{
    using Newtonsoft.Json;

    /// <summary>
    /// Описывает входные параметры для авторизации в Manager.
    /// </summary>
    public class ManagerRPAuthData
    {
        /// <summary>
        /// Логин
        /// </summary>        
        private string _login = string.Empty;
        /// <summary>
        /// Пароль
        /// </summary>
        private string _password = string.Empty;
        /// <summary>
        /// Авторизационный токен получается первым. потоком
        /// </summary>
        private string _token = string.Empty;
        /// <summary>
        /// Авторизационный идентификатор выдается при авторизации по апи
        /// </summary>
        private string _apiId = string.Empty;
        /// <summary>
        /// Авторизационный токен получается при авторизации по апи 
        /// </summary>
        private string _apiToken = string.Empty;

        /// <summary>
        /// Путь к открываемому/сохраняемому документу
        /// </summary>
        private string _resultDocsPath = string.Empty;

        /// <summary>
        /// Логин
        /// </summary>
        [JsonProperty("login")]
        public string Login
        {
            // The key is "login". Renaming the property does not change the wire name, but editing
            // the attribute breaks the exchange. Fields start as empty strings, so an unset value
            // serializes as "" rather than null.
            get => this._login;
            set => this._login = value;
        }

        /// <summary>
        /// Пароль
        /// </summary>
        [JsonProperty("password")]
        public string Password
        {
            // Stored and serialized as plain text under "password". Anything that writes this
            // object out as JSON also writes the password.
            get => this._password;
            set => this._password = value;
        }

        /// <summary>
        /// Token, ApiId and ApiToken have no doc comments of their own. The field comments say the
        /// token is obtained first and the api pair is issued on API authorization. Nothing here
        /// checks that order.
        /// </summary>
        [JsonProperty("token")]
        public string Token
        {
            // A JSON null for "token" sets the field to null and replaces the empty-string
            // default, so callers cannot rely on a non-null value.
            get => this._token;
            set => this._token = value;
        }
        [JsonProperty("apiId")]
        public string ApiId
        {
            // Stays an empty string until a response or caller assigns it. Treat empty as "not yet
            // authorized by API".
            get => this._apiId;
            set => this._apiId = value;
        }
        [JsonProperty("apiToken")]
        public string ApiToken
        {
            // Paired with ApiId. Both are set independently, so one may be filled while the other
            // is empty.
            get => this._apiToken;
            set => this._apiToken = value;
        }

        [JsonProperty("resultDocsPath")]
        public string ResultDocsPath
        {
            // A path to the opened or saved document, held as a raw string. No existence or format
            // check is done here.
            get => this._resultDocsPath;
            set => this._resultDocsPath = value;
        }
    }
}
