using Newtonsoft.Json;

namespace GARTARO.Subsidiary.Forms.Models
{
    /// <summary>
    /// Базовая модель настроек документа по проверяю лицам
    /// </summary>
    internal class ControlPersonDocSettings
    {
        /// <summary>
        /// Скрыть наименования юр. лиц
        /// </summary>
        [JsonProperty(PropertyName = "hideNames")]
        public bool HideNames { get; set; }

        /// <summary>
        /// Скрыть персональные данные
        /// </summary>
        [JsonProperty(PropertyName = "hidePersonalData")]
        public bool HidePersonalData { get; set; }

        /// <summary>
        /// Документ подписан
        /// </summary>
        [JsonProperty(PropertyName = "isSigned")]
        public bool IsSigned { get; set; }
    }
}
