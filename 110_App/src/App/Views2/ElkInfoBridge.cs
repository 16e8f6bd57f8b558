/*
 * The object exposed to the ManagerELKInfo web page as its scripting object. The page reads the
 * current info as JSON, writes edited JSON back, or asks to cancel, and each answer sets the
 * result on the hosting IDialogHost, which closes the dialog. Panel must be set before the page
 * calls in; ElkInfoForm does this in its constructor.
 */
namespace App.Views2;

using System.Runtime.InteropServices;
using System.Windows.Forms;
using Newtonsoft.Json;
using App.Calendar2;
using App.Mail.Tracking;
using App.Resources;
using OBVEVO.Domain.Manager;

[ComVisible(true)]
public class ElkInfoBridge : IPanelController {
    private IDialogHost panel;

    public IDialogHost Panel {
        get { return this.panel; }
        set { this.panel = value; }
    }

    public readonly ManagerELKInfo Info = new ManagerELKInfo();

    public ElkInfoBridge(ManagerELKInfo info) {
        if (info != null) {
            // A non-null argument replaces the default instance, so edits made by WriteTitle land
            // in the caller's object.
            this.Info = info;
        }
    }

    public void Refresh() {
        // Cancel is its only effect; Info stays unchanged.
        this.Panel.Result = DialogResult.Cancel;
    }

    public string ReadTitle() {
        // Returns the current info as JSON for the page to fill its fields from.
        return JsonConvert.SerializeObject(this.Info);
    }

    public void WriteTitle(string value) {
        var info = JsonConvert.DeserializeObject<ManagerELKInfo>(value);
        if (info != null) {
            if (info.HasData) {
                // The save is queued only when the submitted info has HasData set.
                ControlPersonCache.A().QueueSave(StringTable.ao(), StringTable.ao(), StringTable.ao(), DocumentCode.eL);
            }
            this.Info.HasData = info.HasData;
            this.Info.Email = info.Email;
            this.Info.Phone = info.Phone;
            // Result is set after the fields are copied, so the launcher reads complete values
            // once ShowDialog returns OK. JSON that deserializes to null changes nothing and
            // leaves the dialog open.
            this.Panel.Result = DialogResult.OK;
        }
    }
}
