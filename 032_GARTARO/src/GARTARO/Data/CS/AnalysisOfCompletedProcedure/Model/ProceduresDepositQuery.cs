namespace GARTARO.Data.CS.AnalysisOfCompletedProcedure.Model
{
    using Newtonsoft.Json;

    /// <summary>
    /// Query-модель
    /// </summary>
    public class ProceduresDepositQuery
    {
        /// <summary>
        /// Получает или задает отступ в списке процедур, для пересчета пагинации
        /// </summary>
        [JsonProperty("offset")]
        public int Offset { get; set; }

        /// <summary>
        /// Получает или задает количество процедур с депозитом, которым необходимо отправить на
        /// клиент
        /// </summary>
        [JsonProperty("count")]
        public int Count { get; set; }

        /// <summary>
        /// Получает или задает название процедуры
        /// </summary>
        [JsonProperty("procedureNameFilter")]
        public string ProcedureNameFilter { get; set; }

        /// <summary>
        /// Получает или задает флаг, "Сумма перечислена" получает  или задает
        /// показывать ли процедуры, уже перечисленные на ГД
        /// </summary>
        [JsonProperty("showIsReceivedAlsoFilter")]
        public bool ShowIsReceivedAlsoFilter { get; set; }
    }
}
