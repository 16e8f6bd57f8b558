/*
 * Holds a procedure's submit message and submitted flag; JsonProperty sets the camelCase keys
 * exchanged with the web page.
 */
namespace GARTARO.MonitoringProcedures.KommersantMessages.Models
{
    using System;
    using Newtonsoft.Json;

    public class SubmitionInfo
    {
        [JsonProperty("manProcId")]
        public Guid ManProcId { get; set; }

        [JsonProperty("message")]
        public string Message { get; set; }

        [JsonProperty("isSubmited")]
        public bool IsSubmited { get; set; }
    }
}
