/*
 * A fixed-size form that hosts a WebView2 container, shows an HTML page from the application
 * folder, and lets that page talk to an IPanelController. The controller receives this form as its
 * IDialogHost, so script calls can set DialogResult and close the form.
 */
namespace App.Views2;

using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using App.Mail.Tracking;
using App.Resources;
using Bankruptcy.Core;

[ComVisible(true)]
public class ElkInfoForm : Form, IDialogHost {
    private readonly IPanelController controller;
    private System.ComponentModel.IContainer components;
    private GARTARO.WebView2Adapter.UCWebView2Container webView;
    /// <summary>
    /// This default page path is replaced when the public constructor receives a non-empty path.
    /// </summary>
    private readonly string pagePath = Path.Combine(AppPaths.BaseDirectory(), StringTable.EeY());

    private ElkInfoForm() {
        this.InitializeComponent();
    }

    public ElkInfoForm(IPanelController controller, string pagePath = null) : this() {
        if (!string.IsNullOrEmpty(pagePath)) {
            this.pagePath = pagePath;
        }
        this.controller = controller;
        // The controller needs this link back to the form to report OK or Cancel through
        // IDialogHost.Result.
        this.controller.Panel = this;
    }

    private void ElkInfoForm_Load(object sender, EventArgs e) {
        // The scripting object is attached before navigation, so the page can reach the controller
        // once it loads.
        this.webView.ObjectForScriptng = this.controller;
        this.webView.Navigate(this.pagePath);
    }

    protected override void Dispose(bool disposing) {
        if (disposing && this.components != null) {
            this.components.Dispose();
        }
        base.Dispose(disposing);
    }

    private void InitializeComponent() {
        this.webView = new GARTARO.WebView2Adapter.UCWebView2Container();
        this.SuspendLayout();
        this.webView.Dock = DockStyle.Fill;
        this.webView.IsAvailableBrowserWarnMessages = false;
        this.webView.IsAvailableConsoleMessages = true;
        this.webView.IsAvailableRuntimeErrorMessages = true;
        this.webView.IsBuiltInErrorPageEnabled = false;
        this.webView.IsWebBrowserContextMenuAvailable = false;
        this.webView.Location = new System.Drawing.Point(0, 0);
        this.webView.Name = StringTable.CJn();
        this.webView.ObjectForScriptingName = StringTable.Byl();
        this.webView.Size = new System.Drawing.Size(494, 298);
        this.webView.TabIndex = 0;
        this.webView.UserAgent = StringTable.ao();
        this.AutoScaleDimensions = new System.Drawing.SizeF(96f, 96f);
        this.AutoScaleMode = AutoScaleMode.Dpi;
        this.ClientSize = new System.Drawing.Size(494, 298);
        this.Controls.Add(this.webView);
        this.FormBorderStyle = FormBorderStyle.FixedDialog;
        this.MaximizeBox = false;
        this.MinimizeBox = false;
        this.Name = StringTable.Eey();
        this.StartPosition = FormStartPosition.CenterScreen;
        this.Text = StringTable.EeZ();
        this.Load += new EventHandler(this.ElkInfoForm_Load);
        this.ResumeLayout(false);
    }

    /// <summary>
    /// Explicit interface implementation: setting Result to OK or Cancel on a modal form ends
    /// ShowDialog with that value.
    /// </summary>
    DialogResult IDialogHost.Result {
        get { return this.DialogResult; }
        set { this.DialogResult = value; }
    }
}
