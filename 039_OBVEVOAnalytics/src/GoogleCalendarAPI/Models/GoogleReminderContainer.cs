/*
 * Groups reminder overrides with the flag for using default reminders.
 */
namespace OBVEVO.Analytics.GoogleCalendarAPI.Models
{
    public class GoogleReminderContainer
    {
        public GoogleReminder[] overrides { get; set; }
        public bool useDefault { get; set; }
    }
}
