/*
 * Carries the calendar state that ScriptingBridge.GetHostField serializes for the web form. The
 * JsonProperty attributes fix the key names, so renaming a property does not change the JSON.
 */
using System;
using Newtonsoft.Json;
using App.Quarters;

namespace App.DocumentScanning
{
    /// <summary>
    /// Настройки календаря для веб-формы
    /// </summary>
    public class CalendarSettings
    {
        [JsonProperty("currentYear")]
        public int CurrentYear { get; set; }

        [JsonProperty("currentDate")]
        public DateTime CurrentDate { get; set; }

        [JsonProperty("isDownloadedFromDatamart")]
        public bool IsDownloaded { get; set; }

        [JsonProperty("calendar")]
        public YearCalendar Calendar { get; set; }
    }
}
