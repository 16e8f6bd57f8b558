/*
 * A link label that opens the ManagerELKInfo dialog when clicked, writes any confirmed values back
 * into its Info object, and records whether they changed.
 */
namespace App.Mail.Tracking;

using System;
using System.Windows.Forms;
using App.Resources;
using OBVEVO.Domain.Manager;

public class ElkInfoLinkLabel : LinkLabel {
    private ManagerELKInfo info;
    private IWin32Window owner;
    private bool hasChanged;
    private ElkInfoDialogLauncher launcher = new ElkInfoDialogLauncher();

    public IWin32Window Owner {
        get { return this.owner; }
        set { this.owner = value; }
    }

    public ManagerELKInfo Info {
        // Info is created on first read, so it is never null here and can be passed straight to
        // the launcher.
        get { return this.info ?? (this.info = new ManagerELKInfo()); }
        set { this.info = value; }
    }

    public bool HasChanged {
        get { return this.hasChanged; }
    }

    public ElkInfoLinkLabel() {
        this.InitializeComponent();
    }

    protected override void OnClick(EventArgs e) {
        ManagerELKInfo result = this.launcher.ShowElkInfoDialog(this.Info, this.Owner);
        // The comparison must run before the copy below, because it checks the old values against
        // the result; on cancel the launcher returns this same Info object, so every field matches
        // and HasChanged becomes false.
        this.hasChanged = this.Info.HasData != result.HasData || this.Info.Email != result.Email || this.Info.Phone != result.Phone;
        // Fields are copied into the existing object rather than replacing it, so other holders of
        // the same reference see the new values.
        this.Info.HasData = result.HasData;
        this.Info.Email = result.Email;
        this.Info.Phone = result.Phone;
    }

    private void InitializeComponent() {
        this.SuspendLayout();
        this.TabStop = true;
        this.Text = StringTable.COo();
        this.ResumeLayout(false);
    }
}
