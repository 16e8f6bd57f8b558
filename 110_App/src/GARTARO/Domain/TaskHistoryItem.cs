/*
 * Represents one task history entry as JSON with a date, description and user name;
 * DateFormatConverter lets a date format be passed through the JsonConverter attribute.
 */
using System;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;

namespace GARTARO.Domain
{
    public class TaskHistoryItem
    {
        [JsonProperty("date")]
        [JsonConverter(typeof(DateFormatConverter), "dd.MM.yyyy")]
        public DateTime TaskDate { get; set; }

        [JsonProperty("descr")]
        public string Descr { get; set; }

        [JsonProperty("userName")]
        public string UserName { get; set; }
    }

    public class DateFormatConverter : IsoDateTimeConverter
    {
        public DateFormatConverter(string format)
        {
            // Sets the format IsoDateTimeConverter uses for both writing and parsing.
            DateTimeFormat = format;
        }
    }
}
