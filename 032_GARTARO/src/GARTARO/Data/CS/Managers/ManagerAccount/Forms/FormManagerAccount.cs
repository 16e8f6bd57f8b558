/*
 * Hosts a web page inside a fixed-size dialog and exposes an external object to the page's script.
 * The parameterless constructor builds the controls and shrinks the form to fit the primary
 * screen's working area. The overload also points the external object back at this form and fixes
 * the path of the HTML page in the forms folder. When the form loads, the script object is
 * assigned and then the page is opened.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

using OBVEVO.WebForms.Helpers;
using GARTARO.WebView2Adapter;

namespace GARTARO.Data.CS.Managers.ManagerAccount.Forms
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class FormManagerAccount : Form
    {
        private readonly IManagerAccountExternal _external;
        private IContainer components;
        private UCWebView2Container ucWebView2Container1;
        private readonly string _formPath;

        public FormManagerAccount()
        {
            // InitializeComponent has to run first, because AdjustMySize reads the size and
            // MinimumSize that the designer code sets.
            this.InitializeComponent();
            this.AdjustMySize();
        }

        public FormManagerAccount(IManagerAccountExternal external) : this()
        {
            _external = external;
            _external.View = this;
            _formPath = Path.Combine(PathHelper.FormsPath, "managerAccount.index.html");
        }

        private void FormView_Load(object sender, EventArgs e)
        {
            // The script object is assigned before Navigate so that the page can reach it as soon
            // as it loads.
            this.ucWebView2Container1.ObjectForScriptng = this._external;
            ucWebView2Container1.Navigate(this._formPath);
        }

        private void AdjustMySize()
        {
            float dpi;
            const float defaultDpi = 96f;
            using (var graphics = this.CreateGraphics())
            {
                dpi = graphics.DpiX / defaultDpi;
            }

            // For example, with a working area of 1366x728 and a form height of 800, the height
            // becomes 728. MinimumSize is lowered first because WinForms will not set Height below
            // MinimumSize.
            var screenWorkingArea = Screen.PrimaryScreen.WorkingArea;
            if (this.Height > screenWorkingArea.Height)
            {
                if (this.MinimumSize.Height > screenWorkingArea.Height)
                    this.MinimumSize = new Size(this.MinimumSize.Width, screenWorkingArea.Height);
                this.Height = screenWorkingArea.Height;
            }
            if (this.Width > screenWorkingArea.Width)
            {
                if (this.MinimumSize.Width > screenWorkingArea.Width)
                    this.MinimumSize = new Size(screenWorkingArea.Width, this.MinimumSize.Height);
                this.Width = screenWorkingArea.Width;
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        private void InitializeComponent()
        {
            this.ucWebView2Container1 = new UCWebView2Container();
            this.SuspendLayout();
            // 
            // ucWebView2Container1
            // 
            this.ucWebView2Container1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ucWebView2Container1.IsAvailableBrowserWarnMessages = false;
            this.ucWebView2Container1.IsAvailableConsoleMessages = true;
            this.ucWebView2Container1.IsAvailableRuntimeErrorMessages = true;
            this.ucWebView2Container1.IsWebBrowserContextMenuAvailable = false;
            this.ucWebView2Container1.Location = new System.Drawing.Point(0, 0);
            this.ucWebView2Container1.Name = "ucWebView2Container";
            this.ucWebView2Container1.Size = new System.Drawing.Size(704, 361);
            this.ucWebView2Container1.TabIndex = 0;
            this.ucWebView2Container1.UserAgent = "";
            // 
            // FormManagerAccount
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(704, 361);
            this.Controls.Add(this.ucWebView2Container1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "FormManagerAccount";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Свойства банковского счета управляющего";
            this.Load += new System.EventHandler(this.FormView_Load);
            this.ResumeLayout(false);
        }
    }
}
