/*
 * Declares scheduler calls that read, create, update and delete tasks, read holidays and users,
 * sync with Google Calendar, export, and open links.
 */
namespace OBVEVO.WebForms.Interfaces.BrowsersExternal.Scheduller
{
    public interface ISchedullerExternal
    {
        string GetProcedures();

        /// <summary>
        /// Month comes before year here, but GetHolidaysByDate below takes year first; both are
        /// ints, so a swapped call still compiles.
        /// </summary>
        string GetAppointmentsForMonth(int month, int year);

        string GetAppointmentForDate(string dateString);

        void UpdateTask(string appointmentJSONString);

        string GetHolidaysByDate(int year, int month);

        void CreateNewTask(string message);

        string GetManagerList();

        void DeleteTask(string taskID);


        void GoogleCalendarLogout();

        string SyncWithGoogleCalendar();

        void UpdateTaskReadStatus(string jsonTaskData);

        bool CheckGoogleCalendarAttach();

        void AttachToGoogleCalendar();

        /// <summary>
        /// The period arrives as one string rather than two dates.
        /// </summary>
        string GetAppointmentsForPeriod(string jsonPeriodData);

        string GetSchedullerOptions();
        void SaveSchedullerOptions(string optionsString);
        /// <summary>
        /// The value is a string, not a bool.
        /// </summary>
        void SetSendToGoogleCalendarAll(string value);

        void ExportTasks(string options);

        void OpenKadArbitrUrl(string casenumber);

        void OpenDocumentByUrl(string url);

        string GetUserList();

        string GetCurrentUserId();
        string GetAppVersion();

        bool ShowUserList();

        void OnChangeDescriptionMode();

        void OnChangeAssignee();

        void OnChangeTaskStatus();

        void OnAcceptSendToGoogleCalendar();

        void OnSelectHistoryTab();

        bool IsOneDebtorLicense();

        void ShowInfo(string message);
    }
}
