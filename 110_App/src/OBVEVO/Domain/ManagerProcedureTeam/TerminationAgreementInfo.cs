/*
 * Name, number, notes and two optional dates of a termination agreement. Both dates are nullable
 * and read through DateConverter, so a missing key leaves null; the agreementdate key is all
 * lowercase, unlike effectiveDate.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using System;

namespace OBVEVO.Domain.ManagerProcedureTeam
{
    [Serializable]
    public class TerminationAgreementInfo
    {
        [JsonProperty("name")]
        public string Name { get; set; }

        [JsonProperty("number")]
        public string Number { get; set; }

        [JsonProperty("agreementdate")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime? AgreementDate { get; set; }

        [JsonProperty("effectiveDate")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime? EffectiveDate { get; set; }

        [JsonProperty("notes")]
        public string Notes { get; set; }
    }
}
