/*
 * One measure of a restructuring plan. Text fields start empty instead of null, the deadline is
 * free text rather than a date, and Expanses is decimal, so money sums keep exact decimal digits.
 */
using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.ManagerReportPreview.RestructuringPlan
{
    [Serializable]
    public class Measure
    {
        [JsonProperty("id")]
        public Guid Id { get; set; }
        [JsonProperty("name")]
        public string Name { get; set; } = "";
        [JsonProperty("description")]
        public string Description { get; set; } = "";
        [JsonProperty("deadline")]
        public string Deadline { get; set; } = "";
        [JsonProperty("expanses")]
        public decimal Expanses { get; set; }
        [JsonProperty("result")]
        public MeasureResult Result { get; set; }
    }
    
}
