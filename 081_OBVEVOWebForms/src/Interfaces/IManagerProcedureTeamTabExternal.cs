/*
 * Team tab calls: tab name, content and ready signal, adding, editing, deleting and cloning team
 * entries by id, and instructions.
 */
namespace OBVEVO.WebForms.Interfaces
{
    public interface IManagerProcedureTeamTabExternal<T>
    {
        string GetTabName();
        string GetContentForTab();
        void TabReady();
        string AddNewManProcTeam();
        string EditManProcTeam(string idItem);
        bool DeleteManProcTeam(string idItem);
        string CloneManProcTeam(string teamId);
        void OpenInstructions();
    }
}
