/*
 * Carries an event organizer's email, display name and self flag for serialization.
 */
namespace OBVEVO.Analytics.GoogleCalendarAPI.Models
{
    public class GoogleEventOrganizer
    {
        public string email { get; set; }
        public string displayName { get; set; }
        public bool self { get; set; }
    }
}
