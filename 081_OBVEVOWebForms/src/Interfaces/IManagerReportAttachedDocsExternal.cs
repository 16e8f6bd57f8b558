/*
 * Attached documents form calls: the default list and view content, saving the list as JSON, a
 * delete confirmation, an info alert, two statistics calls, and close.
 */
namespace OBVEVO.WebForms.Interfaces
{
    public interface IManagerReportAttachedDocsExternal
    {
        string GetDefaultDocList();
        string GetViewContent();
        void CloseForm();
        bool ShowConfirmItemDelete();
        void SaveAttachedDocList(string jsonAttachedDocList);
        void AlertInfo(string message);
        void SendStatisticsDocumentSave();
        void SendStatisticsRemoveAllDocuments();
    }
}
