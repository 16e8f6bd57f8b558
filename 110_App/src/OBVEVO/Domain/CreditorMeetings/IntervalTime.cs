using Newtonsoft.Json;

namespace OBVEVO.Domain.CreditorMeetings
{
    public class IntervalTime
    {
        /// <summary>
        /// Начало интервала
        /// </summary>
        [JsonProperty("начало")]
        public string Begin { get; set; }

        /// <summary>
        /// Конец интервала
        /// </summary>
        [JsonProperty("конец")]
        public string End { get; set; }
    }
}
