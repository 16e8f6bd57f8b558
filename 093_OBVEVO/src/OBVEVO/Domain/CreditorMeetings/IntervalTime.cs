/*
 * Carries an interval's begin and end as plain strings under Russian JSON keys, with no date
 * parsing.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.CreditorMeetings
{
    public class IntervalTime
    {
        [JsonProperty("начало")]
        public string Begin { get; set; }

        [JsonProperty("конец")]
        public string End { get; set; }
    }
}
