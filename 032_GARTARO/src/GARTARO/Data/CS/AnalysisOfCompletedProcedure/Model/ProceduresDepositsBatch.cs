namespace GARTARO.Data.CS.AnalysisOfCompletedProcedure.Model
{
    using System.Collections.Generic;

    using Newtonsoft.Json;

    /// <summary>
    /// Порция данных для отправки на клиент по запросу процедур с депозитом
    /// </summary>
    public class ProceduresDepositsBatch
    {
        /// <summary>
        /// Отступ, соответствующий переданным процедурам
        /// </summary>
        [JsonProperty("offset")]
        public int Offset { get; set; }

        /// <summary>
        /// Порция процедур с депозитом
        /// </summary>
        [JsonProperty("procedureList")]
        public List<ProcedureDepositInfoModel> ProcedureList { get; set; }

        /// <summary>
        /// Получает или задает общее число процедур с депозитом. Должно сообщаться не зависимо от
        /// отступа и количества, указанных в запросе, чтобы правильно пересчитался бесконечный
        /// скроллинг на клиенте
        /// </summary>
        [JsonProperty("totalCount")]
        public int TotalCount { get; set; }
    }
}
