/*
 * Carries what is needed to finish a procedure: its id, finish status, court act, court and
 * resolution dates, court names, definition and release types, and two free texts, all under
 * camelCase JSON keys.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using System;
namespace OBVEVO.Domain.ManagerProcedure
{
    [Serializable]
    public class ManagerProcedureFinishModel
    {
        [JsonProperty("manProcId")]
        public Guid ManProcId { get; set; }

        [JsonProperty("status")]
        public ProcedureFinishStatus ProcedureFinishStatus { get; set; }

        [JsonProperty("courtAct")]
        public CourtAct CourtAct { get; set; }

        /// <summary>
        /// Non-nullable and read through DateConverter; when the key is absent the converter is not
        /// called and the value stays DateTime.MinValue.
        /// </summary>
        [JsonProperty("courtDate")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime CourtDate { get; set; }

        /// <summary>
        /// Starts as an empty string, whereas CourtName stays null when its key is absent.
        /// </summary>
        [JsonProperty("procedureCourtName")]
        public string ProcedureCourtName { get; set; } = string.Empty;

        [JsonProperty("courtName")]
        public string CourtName { get; set; }

        [JsonProperty("resolutionDate")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime ResolutionDate { get; set; }

        [JsonProperty("definitionType")]
        public Definition Definition { get; set; }

        [JsonProperty("releaseType")]
        public ReleaseType ReleaseType { get; set; }

        /// <summary>
        /// Starts as an empty string, whereas EfrsbText stays null when its key is absent.
        /// </summary>
        [JsonProperty("releaseText")]
        public string ReleaseText { get; set; } = string.Empty;

        [JsonProperty("efrsbText")]
        public string EfrsbText { get; set; }
    }
}
