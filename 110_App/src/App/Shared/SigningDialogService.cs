/*
 * Shows a modal web-view dialog for the given certificate serial numbers, title and message. On OK
 * it returns the dialog form's Title, otherwise null, and it disposes the container either way.
 */
using Analysis.Dialogs;
using System.Windows.Forms;

namespace App.Shared
{
    public class SigningDialogService
    {
        public string ShowFileChooser(string[] certificatesSerialNumber, string title, string message = "", IWin32Window owner = null)
        {
            var dialogForm = new CertificateExportBridge(certificatesSerialNumber, title, message);

            using (var webViewContainer = new WebViewDialog(dialogForm, null))
            {
                if (webViewContainer.ShowDialog(owner) == DialogResult.OK) return dialogForm.Title;
            }

            return null;
        }
    }
}
