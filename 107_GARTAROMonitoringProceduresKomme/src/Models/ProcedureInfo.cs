using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using System;

namespace GARTARO.MonitoringProcedures.KommersantMessages.Models
{
    /// <summary>
    /// Информация о процедуре.
    /// </summary>
    public class ProcedureInfo
    {
        /// <summary>
        /// ID процедуры.
        /// </summary>
        [JsonProperty("manprocId")]
        public Guid ManprocId { get; set; }

        /// <summary>
        /// Имя Должника.
        /// </summary>
        [JsonProperty("debtorName")]
        public string DebtorName { get; set; }

        /// <summary>
        /// Id типа процедуры.
        /// </summary>
        [JsonProperty("procedureTypeId")]
        public Guid ProcedureTypeId { get; set; }

        /// <summary>
        /// Текст типа процедуры.
        /// </summary>
        [JsonProperty("procedureTypeName")]
        public string ProcedureTypeName { get; set; }

        /// <summary>
        /// Номер дела.
        /// </summary>
        [JsonProperty("caseNumber")]
        public string CaseNumber { get; set; }

        /// <summary>
        /// Дата отправки.
        /// </summary>
        [JsonProperty("submitDate")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime? SubmitDate { get; set; }

        /// <summary>
        /// Закрыта ли процедура.
        /// </summary>
        [JsonProperty("isClosed")]
        public bool IsClosed { get; set; }
    }
}
