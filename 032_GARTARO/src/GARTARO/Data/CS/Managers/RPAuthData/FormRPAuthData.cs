/*
 * A fixed-size dialog that fills itself with a WebView2 container showing the page for the postal
 * service credentials. The page's script can reach the IRPAuthDataExternal object under the name
 * "external". That object can close the dialog by setting DialogResult and can run code on the UI
 * thread through Invoke; the two explicit interface members pass these straight to the form.
 */
namespace GARTARO.Data.CS.Managers.RPAuthData
{
    using System;
    using System.ComponentModel;
    using System.IO;
    using System.Windows.Forms;
    using GARTARO.WebView2Adapter;
    using OBVEVO.WebForms.Helpers;

    public class FormRPAuthData : Form, IFormRPAuthData
    {
        private readonly IRPAuthDataExternal _external;
        private readonly string _formPath = Path.Combine(PathHelper.FormsPath, "rpApiAuthData.index.html");
        private IContainer components;
        private UCWebView2Container ucWebView2Container;

        private FormRPAuthData()
        {
            InitializeComponent();
        }

        public FormRPAuthData(IRPAuthDataExternal external, string formPath = null)
            : this()
        {
            if (!string.IsNullOrEmpty(formPath))
            {
                _formPath = formPath;
            }
            _external = external;
            // The back reference is set here, so the external object can set DialogResult on this
            // form and call scripts in it.
            _external.View = this;
        }

        private void FormLoad(object sender, EventArgs e)
        {
            // The scripting object is attached before navigation, so the page can already call it
            // when it loads.
            ucWebView2Container.ObjectForScriptng = _external;
            ucWebView2Container.Navigate(_formPath);
        }

        public async void InvokeScript(string functionName, params object[] args)
        {
            await ucWebView2Container.InvokeScript(functionName, args);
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
            this.ucWebView2Container = new UCWebView2Container();
            this.SuspendLayout();

            this.ucWebView2Container.Dock = DockStyle.Fill;
            this.ucWebView2Container.IsAvailableBrowserWarnMessages = false;
            this.ucWebView2Container.IsAvailableConsoleMessages = true;
            this.ucWebView2Container.IsAvailableRuntimeErrorMessages = true;
            this.ucWebView2Container.IsBuiltInErrorPageEnabled = false;
            this.ucWebView2Container.IsWebBrowserContextMenuAvailable = false;
            this.ucWebView2Container.Location = new System.Drawing.Point(0, 0);
            this.ucWebView2Container.Name = "ucWebView2Container";
            this.ucWebView2Container.ObjectForScriptingName = "external";
            this.ucWebView2Container.Size = new System.Drawing.Size(564, 446);
            this.ucWebView2Container.TabIndex = 1;
            this.ucWebView2Container.UserAgent = "";
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(564, 446);
            this.Controls.Add(this.ucWebView2Container);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormRPAuthData";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Учетные данные сервиса Отправка Почты России";
            this.Load += new System.EventHandler(this.FormLoad);
            this.ResumeLayout(false);
        }

        DialogResult IFormRPAuthData.DialogResult
        {
            get { return DialogResult; }
            set { DialogResult = value; }
        }

        object IFormRPAuthData.Invoke(Delegate method)
        {
            return Invoke(method);
        }
    }
}
