using Newtonsoft.Json;

namespace OBVEVO.Domain.PacketRequest
{
    /// <summary>
    /// Serialised JSON holds the fields inherited from PreambleParams alongside "settings" and
    /// "mailOutInfo"; both of these start as null, unlike the nested models elsewhere that are
    /// created on construction.
    /// </summary>
    public class PacketRequestInfo : PreambleParams
    {
        /// <summary>
        /// Данные, вводимые пользователем на форму.
        /// </summary>
        /// <remarks>Информация о настройках, необходимых для создания запроса. Задаётся пользователем на форме.</remarks>
        [JsonProperty("settings")]
        public Settings.PacketRequestSettings Settings { get; set; }

        /// <summary>
        /// Данные, получаемые автоматически из различных ресурсов.
        /// </summary>
        /// <remarks>Информация об исходящем письме. Подтягивается из крипточата во время создания запроса.</remarks>
        [JsonProperty("mailOutInfo")]
        public LastMailOutInfo MailOutInfo { get; set; }
    }
}
