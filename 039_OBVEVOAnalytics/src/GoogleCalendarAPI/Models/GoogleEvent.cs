/*
 * Models one calendar event as mutable properties, mostly plain wrappers over backing fields, plus
 * a DateTime view of the updated string and a content-based equality test. The constructor fills
 * start and end with empty GoogleEventDate objects. EqualsBySummaryDescriptionAndDate compares
 * summary, description and both boundary dates through DatesEqual.
 */
using System;
using System.Web.Script.Serialization;

namespace OBVEVO.Analytics.GoogleCalendarAPI.Models {
    public class GoogleEvent {
        private string id1;
        private string status1;
        private string summary1;
        private string description1;
        private GoogleEventDate start1;
        private GoogleEventDate end1;
        private GoogleEventCreator creator1;
        private GoogleEventAttendee[] attendees1;
        private Boolean locked1;
        private string updated1;
        private string location1;
        private GoogleReminderContainer reminders1;
        private GoogleExtendedPropertiesContainer extendedProperties1;
        private string iCalUID1;

        public string id {
            get { return this.id1; }
            set { this.id1 = value; }
        }

        public string status {
            get { return this.status1; }
            set { this.status1 = value; }
        }

        public string summary {
            get { return this.summary1; }
            set { this.summary1 = value; }
        }

        public string description {
            get { return this.description1; }
            set { this.description1 = value; }
        }

        public GoogleEventDate start {
            get { return this.start1; }
            set { this.start1 = value; }
        }

        public GoogleEventDate end {
            get { return this.end1; }
            set { this.end1 = value; }
        }

        public GoogleEventCreator creator {
            get { return this.creator1; }
            set { this.creator1 = value; }
        }

        public GoogleEventAttendee[] attendees {
            get { return this.attendees1; }
            set { this.attendees1 = value; }
        }

        public Boolean locked {
            get { return this.locked1; }
            set { this.locked1 = value; }
        }

        public string updated {
            get { return this.updated1; }
            set { this.updated1 = value; }
        }

        public string location {
            get { return this.location1; }
            set { this.location1 = value; }
        }

        public GoogleReminderContainer reminders {
            get { return this.reminders1; }
            set { this.reminders1 = value; }
        }

        public GoogleExtendedPropertiesContainer extendedProperties {
            get { return this.extendedProperties1; }
            set { this.extendedProperties1 = value; }
        }

        /// <summary>
        /// ScriptIgnore makes JavaScriptSerializer skip this property, so that serializer reads and
        /// writes only the updated string.
        /// </summary>
        [ScriptIgnore]
        public DateTime UpdatedRaw {
            get {
                // DateTime.Parse throws when updated is null or unparsable, so reading this on an
                // event with no updated value fails.
                var raw = DateTime.Parse(this.updated);
                // Rebuilding from components drops fractional seconds and forces Local kind
                // whatever kind Parse returned, without converting the clock values.
                return new DateTime(raw.Year, raw.Month, raw.Day, raw.Hour, raw.Minute, raw.Second, DateTimeKind.Local);
            }
            // Only text is stored, so the value read back depends on
            // GoogleEventDate.GetDateTimeString's format, and the getter then drops any fractional
            // seconds.
            set { this.updated = GoogleEventDate.GetDateTimeString(value); }
        }

        public string iCalUID {
            get { return this.iCalUID1; }
            set { this.iCalUID1 = value; }
        }

        /// <summary>
        /// Start and end begin non-null so callers can set their fields directly; assigning null
        /// later is still allowed and DatesEqual handles it.
        /// </summary>
        public GoogleEvent() {
            this.start = new GoogleEventDate();
            this.end = new GoogleEventDate();
        }

        /// <summary>
        /// Throws if either event is null. Id, status and the other fields are ignored; start and
        /// end are compared by their date and dateTime strings, where two nulls are equal.
        /// </summary>
        public static bool EqualsBySummaryDescriptionAndDate(GoogleEvent first, GoogleEvent second) {
            // string.Equals treats null and empty as different, so a missing description does not
            // match an empty one.
            return string.Equals(first.summary, second.summary)
                   && string.Equals(first.description, second.description)
                   && DatesEqual(first.start, second.start)
                   && DatesEqual(first.end, second.end);
        }

        private static bool DatesEqual(GoogleEventDate a, GoogleEventDate b) {
            if (a == null || b == null) return a == b;
            // Both fields must match, so an all-day date never equals a timed dateTime value for
            // the same day.
            return string.Equals(a.date, b.date) && string.Equals(a.dateTime, b.dateTime);
        }
    }
}
