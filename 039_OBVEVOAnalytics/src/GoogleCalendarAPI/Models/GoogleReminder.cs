/*
 * Carries one reminder's method and its minutes value for serialization.
 */
namespace OBVEVO.Analytics.GoogleCalendarAPI.Models
{
    public class GoogleReminder
    {
        public string method { get; set; }
        public int minutes { get; set; }
    }
}
