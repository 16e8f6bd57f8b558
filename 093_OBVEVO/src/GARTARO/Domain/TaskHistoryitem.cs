/*
 * One entry of a task's action log, written to JSON with the short keys date, descr and userName.
 */
using System;
using Newtonsoft.Json;

namespace GARTARO.Domain
{
    public class TaskHistoryItem
    {
        /// <summary>
        /// The date is written and parsed only as day.month.year, so any time of day is lost in a
        /// round trip.
        /// </summary>
        [JsonProperty("date")]
        [JsonConverter(typeof(DateFormatConverter), "dd.MM.yyyy")]
        public DateTime TaskDate {set; get;}
        
        [JsonProperty("descr")]
        public string Descr { set; get; }
        
        [JsonProperty("userName")]
        public string UserName { set; get; }
        
    }

    /// <summary>
    /// The JsonConverter attribute passes its extra format argument to this constructor, which sets
    /// the IsoDateTimeConverter pattern.
    /// </summary>
    public class DateFormatConverter : Newtonsoft.Json.Converters.IsoDateTimeConverter
    {
        public DateFormatConverter (string format)
        {
            DateTimeFormat = format;
        }

    }

}
