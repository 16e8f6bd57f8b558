/*
 * Task list panel calls: logging, loading tasks and procedures as strings, opening a task's
 * properties with a procedure id and flag, closing or expanding panels, and opening a Fedresurs
 * message by guid.
 */
namespace OBVEVO.WebForms.Interfaces
{
    public interface IManagerTaskListExternal
    {
        void LogDebug(string messageText);

        void LogError(string messageText);

        string GetManagerTasks();

        string GetProceduresList();

        bool OpenTaskProps(string taskProps, string manProcId, bool isElrolor);

        void CloseTaskListPanel();

        void CloseTaskPropsPanel();

        void ShowFullTaskListPanel();

        void OpenFedresursMessageLink(string messageGuid);
    }
}
