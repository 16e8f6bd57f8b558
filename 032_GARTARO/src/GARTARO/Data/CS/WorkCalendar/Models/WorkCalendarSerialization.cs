/*
 * JSON model sent to the calendar page: the year and date shown, a flag for datamart-loaded data,
 * and the calendar itself, under fixed camel-case keys.
 */
using Newtonsoft.Json;
using OBVEVO.SharpUtils.Actions;
using System;

namespace GARTARO.Data.CS.WorkCalendar.Models
{
    public class WorkCalendarSerialization
    {
        [JsonProperty("currentYear")]
        public int CurrentYear { get; set; }
        [JsonProperty("currentDate")]
        public DateTime CurrentDate { get; set; }
        [JsonProperty("isDownloadedFromDatamart")]
        public bool IsDownloadedFromDatamart { get; set; }
        [JsonProperty("calendar")]
        public WorkCalendarBase Calendar { get; set; }
    }
}
