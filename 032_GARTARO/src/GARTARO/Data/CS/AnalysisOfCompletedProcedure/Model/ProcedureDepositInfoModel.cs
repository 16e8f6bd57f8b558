namespace GARTARO.Data.CS.AnalysisOfCompletedProcedure.Model
{
    using System;

    using Newtonsoft.Json;

    using OBVEVO.Domain.Converters.JsonConverters;

    /// <summary>
    /// Модель процедуры с депозитом для отправки на клиент
    /// </summary>
    public class ProcedureDepositInfoModel
    {
        /// <summary>
        /// Получает или задает ИД процедуры
        /// </summary>
        [JsonProperty("manProcId")]
        public Guid ManProcId { get; set; }

        /// <summary>
        /// Получает или задает название процедуры
        /// </summary>
        [JsonProperty("procedureName")]
        public string ProcedureName { get; set; }

        /// <summary>
        /// Получает или задает дату окончания процедуры
        /// </summary>
        [JsonConverter(typeof(DateConverter))]
        [JsonProperty("dateCloseProcedure")]
        public DateTime DateCloseProcedure { get; set; }

        /// <summary>
        /// Получает или задает суммы на депозите
        /// </summary>
        [JsonProperty("sumOnDeposit")]
        public double SumOnDeposit { get; set; }

        /// <summary>
        /// Получает или задает флаг, указывающий, перечислены ли средства на ГД
        /// </summary>
        [JsonProperty("isReceived")]
        public bool IsReceived { get; set; }

        /// <summary>
        /// Получает или задает, закрыта ли дата
        /// </summary>
        [JsonProperty("isClosed")]
        public bool IsClosed { get; set; }
    }
}
