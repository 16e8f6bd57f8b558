using OBVEVO.Domain.DocumentScans;
using System.Windows.Forms;

namespace GARTARO.FileStore.Core.Interfaces
{
    /// <summary>
    /// What the add-document dialog asks of a document-scan controller: the file to add, the
    /// document types it offers and the adding itself.
    /// </summary>
    public interface IAddDocument
    {
        string SelectDocument(IWin32Window owner = null);

        string GetDocumentTypesJson();

        /// <summary>
        /// Copies the file into the store and returns the new list, or null when nothing was added.
        /// </summary>
        DocumentScanList AddDocument(DocumentScan document, IWin32Window owner = null);
    }

    /// <summary>
    /// A person's document scans (manager, debtor) as the scans tab uses them.
    /// </summary>
    public interface IDocumentScanController : IAddDocument
    {
        DocumentScanList LoadDocuments();

        DocumentScanList DeleteDocument(DocumentScan document, IWin32Window owner = null);

        void OpenFolder(IWin32Window owner = null);
    }

    /// <summary>
    /// The message boxes the controllers show, so a test can answer them.
    /// </summary>
    public interface IDocScanControllerAlert
    {
        void Warning(IWin32Window owner, string message);

        bool YesNo(IWin32Window owner, string message);
    }
}
