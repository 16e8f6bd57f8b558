/*
 * Carries one attendee's email, display name, self flag and response status for serialization.
 */
namespace OBVEVO.Analytics.GoogleCalendarAPI.Models
{
    public class GoogleEventAttendee
    {
        public string email { get; set; }
        public string displayName { get; set; }
        public bool self { get; set; }
        public string responseStatus { get; set; }
    }
}
