/*
 * Carries an event creator's email and self flag for serialization.
 */
namespace OBVEVO.Analytics.GoogleCalendarAPI.Models
{
    public class GoogleEventCreator
    {
        public bool self { get; set; }
        public string email { get; set; }
    }
}
