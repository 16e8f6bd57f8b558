using Newtonsoft.Json;

namespace GARTARO.MonitoringProcedures.KommersantMessages.Models
{
    /// <summary>
    /// Заявление для генерации.
    /// </summary>
    public class ApplicationGenerationModel
    {
        /// <summary>
        /// Контент документа.
        /// </summary>
        [JsonProperty("content")]
        public string DocumentContent { get; set; }

        /// <summary>
        /// Информация о процедуре.
        /// </summary>
        [JsonProperty("procedure")]
        public ProcedureInfo Procedure { get; set; }
    }
}
