/*
 * Describes an event to send, with summary, dates, iCalUID, reminders and extended properties
 * under their serialized lower-case names.
 */
using System.Web.Script.Serialization;

namespace OBVEVO.Analytics.GoogleCalendarAPI.Models
{
    public class GoogleEventRequest
    {
        public string summary { get; set; }
        public string description { get; set; }
        public GoogleEventDate start { get; set; }
        public GoogleEventDate end { get; set; }
        public string iCalUID { get; set; }
        public bool locked { get; set; }
        public string location { get; set; }
        public GoogleReminderContainer reminders { get; set; }
        public GoogleExtendedPropertiesContainer extendedProperties { get; set; }
        /// <summary>
        /// Pre-creates start and end so callers can set DateTimeRaw at once; reminders and
        /// extendedProperties stay null unless assigned.
        /// </summary>
        public GoogleEventRequest()
        {
            this.start = new GoogleEventDate();
            this.end = new GoogleEventDate();
        }
    }
}
