/*
 * Opens the web-based ManagerELKInfo dialog on a copy of the given info and returns the edited
 * copy when the user confirms, or the caller's original object otherwise.
 */
namespace App.Mail.Tracking;

using System.Windows.Forms;
using App.Views2;
using OBVEVO.Domain.Manager;

public class ElkInfoDialogLauncher {
    public ManagerELKInfo ShowElkInfoDialog(ManagerELKInfo info = null, IWin32Window owner = null) {
        // Editing a copy leaves the caller's object untouched on cancel, and a null input starts
        // the dialog from empty fields.
        var copy = new ManagerELKInfo();
        if (info != null) {
            copy.HasData = info.HasData;
            copy.Email = info.Email;
            copy.Phone = info.Phone;
        }
        var bridge = new ElkInfoBridge(copy);
        using (var form = new ElkInfoForm(bridge, null)) {
            if (form.ShowDialog(owner) == DialogResult.OK) {
                return bridge.Info;
            }
            // On cancel the original reference comes back unchanged, so a null input yields null.
            return info;
        }
    }
}
