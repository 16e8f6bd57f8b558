/*
 * Plain data holder for a calendar's id, summary and description, each a string property over its
 * own backing field.
 */
namespace OBVEVO.Analytics.GoogleCalendarAPI.Models {
    public class GoogleCalendar {
        private string id1;
        private string summary1;
        private string description1;
        /// <summary>
        /// Every setter stores the value as given, so null and empty strings pass through
        /// unchanged.
        /// </summary>
        public string id {
            get { return this.id1; }
            set { this.id1 = value; }
        }

        public string summary {
            get { return this.summary1; }
            set { this.summary1 = value; }
        }

        public string description {
            get { return this.description1; }
            set { this.description1 = value; }
        }
    }
}
