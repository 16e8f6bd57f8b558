/*
 * A restructuring plan's measures, confirmation date and other information. Measures stays null
 * when its key is absent, and the non-nullable date read through DateConverter then stays
 * DateTime.MinValue.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using System;
using System.Collections.Generic;

namespace OBVEVO.Domain.ManagerReportPreview.RestructuringPlan
{
    [Serializable]
    public class RestructuringPlanContent
    {
        [JsonProperty("measures")]
        public List<Measure> Measures { get; set; }
        [JsonProperty("planConfirmDate")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime PlanConfirmDate { get; set; }
        [JsonProperty("otherInfo")]
        public string OtherInfo { get; set; }
    }
}
