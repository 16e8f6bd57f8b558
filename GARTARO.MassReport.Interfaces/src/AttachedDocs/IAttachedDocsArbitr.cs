using System;
using System.Windows.Forms;
using OBVEVO.Domain.MassReport;

namespace GARTARO.MassReport.Interfaces.AttachedDocs
{
    /// <summary>
    /// Documents attached to a report for the arbitration court, as their window uses them.
    /// </summary>
    public interface IAttachedDocsArbitrController
    {
        string OpenFileExplorer(IWin32Window owner);
        void AddDocumentToAttachment(Report report, Attachment attachment, string fileToAddPath);
        void RemoveDocumentFromAttachment(Attachment attachment);
        void UpdateAttachmentList(Report currentReport, Attachment updatedAttachment);
        void OpenFile(string pathToDocument);
        bool AlertYesNo(string message, IWin32Window owner);
        void ShowMessage(string message, IWin32Window owner);
        void SendStatisticToDatamart(int statisticNumber);
    }

    /// <summary>
    /// The attached-documents window as its factory hands it out.
    /// </summary>
    public interface IAttachedDocsArbitrExternal : IDisposable
    {
        DialogResult ShowDialog(IWin32Window owner);
    }
}
