using GARTARO.MonitoringProcedures.Seed.Enums;
using GARTARO.MonitoringProcedures.Seed.Models;
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using System;

namespace GARTARO.MonitoringProcedures.KommersantMessages.Models
{
    /// <summary>
    /// Фильтр сообщений для экрана реестра сообщений.
    /// </summary>
    public class KommersantMessagesQuery : BaseFilterModel
    {
        /// <summary>
        /// Необходимо еще показать сообщения, по которым была определена дата отправки?.
        /// </summary>
        [JsonProperty("showSubmitted")]
        public bool ShowSubmitted { get; set; }

        /// <summary>
        /// Сортировать по дате отправки.
        /// </summary>
        [JsonProperty("sortBySubmitDate")]
        public SortOrder SortBySubmitDate { get; set; }

        /// <summary>
        /// Дата отправки сообщения.
        /// </summary>
        [JsonProperty("submitDateSearch")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime? SubmitDateSearch { get; set; }

        /// <summary>
        /// Искомая процедура.
        /// </summary>
        [JsonProperty("procedureNameSearch")]
        public string ProcedureNameSearch { get; set; }

        /// <summary>
        /// Номер дела для поиска.
        /// </summary>
        [JsonProperty("caseNumberSearch")]
        public string CaseNumberSearch { get; set; }
    }
}
