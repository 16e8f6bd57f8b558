/*
 * Holds login, password, token, API id and token, and a result-documents path under camelCase JSON
 * keys. Every property starts as an empty string, so a fresh instance or JSON lacking a key gives
 * empty text, while an explicit JSON null still sets null.
 */
using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.Manager
{
    /// <summary>
    /// Данные авторизации АУ для АПИ Реестра прав на жилье
    /// </summary>
    public class ManagerRPAuthData
    {
        [JsonProperty("login")]
        public string Login { get; set; } = String.Empty;
        [JsonProperty("password")]
        public string Password { get; set; } = String.Empty;
        [JsonProperty("token")]
        public string Token { get; set; } = String.Empty;
        [JsonProperty("apiId")]
        public string ApiId { get; set; } = String.Empty;
        [JsonProperty("apiToken")]
        public string ApiToken { get; set; } = String.Empty;
        [JsonProperty("resultDocsPath")]
        public string ResultDocsPath { get; set; } = string.Empty;
    }
}
