using Newtonsoft.Json;

namespace GARTARO.MonitoringProcedures.KommersantMessages.Models
{
    /// <summary>
    /// Модель настроек генерации заявления.
    /// </summary>
    public class ApplicationGenerationSettings
    {
        /// <summary>
        /// Сохранить в один файл.
        /// </summary>
        [JsonProperty("saveAsOne")]
        public bool SaveAsOne { get; set; }

        /// <summary>
        /// Открыть после сохранения.
        /// </summary>
        [JsonProperty("openAfterSave")]
        public bool OpenAfterSave { get; set; }
        
        /// <summary>
        /// Путь для сохранения.
        /// </summary>
        [JsonProperty("pathToSave")]
        public string PathToSave { get; set; }

        /// <summary>
        /// Стили документа.
        /// </summary>
        [JsonProperty("styles")]
        public string Styles { get; set; }

        /// <summary>
        /// Заголовок документа.
        /// </summary>
        [JsonProperty("headerForWord")]
        public string HeaderForWord { get; set; }
    }
}
