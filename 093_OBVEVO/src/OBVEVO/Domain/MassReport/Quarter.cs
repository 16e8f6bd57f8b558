/*
 * Describes a quarter for JSON exchange as a year, start and end dates, and a name string, keyed
 * by the attribute names.
 */
using System;
using Newtonsoft.Json;

namespace OBVEVO.Domain.MassReport
{
    public class Quarter
    {
        [JsonProperty("year")]
        public int Year { get; set; }
        [JsonProperty("startDate")]
        public DateTime StartDate { get; set; }
        [JsonProperty("endDate")]
        public DateTime EndDate { get; set; }
        [JsonProperty("quarterName")]
        public string QuarterName { get; set; }
    }
}
