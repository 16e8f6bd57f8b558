/*
 * Contract for a disposable progress window that is shown with a title, optional cancel support
 * and owner, logs messages, hides or closes, and raises Cancelled.
 */
using System;
using System.Security.Permissions;
using System.Windows.Forms;
using System.Timers;

namespace OBVEVO.Common.CS
{
    public interface IProgress2 : IDisposable
    {
        void SetTitle( string title );
        void ShowForm( string title, bool cancellable = true, IWin32Window owner = null );
        void SetCancellable( bool cancellable );
        void AddMessageToLog( string message );
        void CloseForm();
        void HideForm();
        event Action Cancelled;
    }
}
