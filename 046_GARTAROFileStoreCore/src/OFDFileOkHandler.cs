/*
 * Adapts the dialog's FileOk event, whose handler gets only sender and args, to a callback that
 * also receives the owner window stored at construction. Events whose sender is not an
 * OpenFileDialog are ignored.
 */
using System.ComponentModel;
using System.Windows.Forms;

namespace GARTARO.FileStore.Core
{
    internal class OFDFileOkHandler
    {
        private IWin32Window _parentWindow;
        private System.Action<IWin32Window, OpenFileDialog, CancelEventArgs> _innerHandleMethod;

        public OFDFileOkHandler(IWin32Window parentWindow, System.Action<IWin32Window, OpenFileDialog, CancelEventArgs> innerHandleMethod)
        {
            _parentWindow = parentWindow;
            _innerHandleMethod = innerHandleMethod;
        }

        public void File_OK(object sender, CancelEventArgs e)
        {
            OpenFileDialog ofd = sender as OpenFileDialog;

            if (ofd == null)
                return;

            // A null callback does nothing; a callback that sets e.Cancel keeps the dialog open.
            _innerHandleMethod?.Invoke(_parentWindow, ofd, e);
        }
    }
}
