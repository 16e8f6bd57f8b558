/*
 * Attached-files tab calls: tab name, content and ready signal, plus adding, removing, printing,
 * viewing and previewing files and opening their folder.
 */
namespace OBVEVO.WebForms.Interfaces
{
    public interface IManagerProcedurePropsAttachedFileTabExternal
    {
        string GetTabName();

        string GetContentForTab();

        void TabReady();

        string AddAttachedFile();

        bool RemoveAttachedFile(string filename);

        void OpenAttachedFileFolder();

        void PrintAttachedFile(string lename);

        void ViewSelectedFile(string filename);

        void ClearPreview();
    }
}
