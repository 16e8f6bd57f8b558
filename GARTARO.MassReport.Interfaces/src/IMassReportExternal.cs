using System;
using System.Windows.Forms;

namespace GARTARO.MassReport.Interfaces
{
    /// <summary>
    /// The mass report window as its factory hands it out: shown as a dialog and disposed.
    /// </summary>
    public interface IMassReportExternal : IDisposable
    {
        DialogResult ShowDialog(IWin32Window owner);
    }

    /// <summary>
    /// The window's progress protocol (start, message, close) and the window to place dialogs over.
    /// </summary>
    public interface IProgressView
    {
        void ProgressFormStart();
        void ProgressFormClose();
        void ProgressFormShowMessage(string text);
        IWin32Window GetProgressForm();
    }
}
