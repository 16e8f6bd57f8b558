using System.Runtime.InteropServices;

namespace GARTARO.FileStore.Forms.Interfaces
{
    /// <summary>
    /// The calls the document-scans page makes on its tab. Asynchronous calls return a task id
    /// and answer through window.externalObj.success/fail.
    /// </summary>
    [ComVisible(true)]
    public interface IDocumentScanExternal
    {
        string GetViewContent();

        string DeleteDocument(string documentJson);

        void OpenFolder();

        string ShowAddDocumentDialog();

        string ShowYesNo(string message);

        void OnKeyEnter();

        void OnKeyEscape();
    }

    /// <summary>
    /// The calls the add-document page makes on its dialog.
    /// </summary>
    [ComVisible(true)]
    public interface IAddDocumentExternal
    {
        string GetDocumentType();

        string GetDocumentTypes();

        string ShowYesNo(string message);

        string SelectDocument();

        string SaveAndClose(string documentJson);

        void Cancel();
    }
}
