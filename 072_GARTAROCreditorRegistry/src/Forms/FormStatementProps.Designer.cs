namespace GARTARO.CreditorRegistry.Forms
{
    partial class FormStatementProps
    {
        private System.ComponentModel.IContainer components = null;

        private GARTARO.WebView2Adapter.UCWebView2Container WebBrowser;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.WebBrowser = new GARTARO.WebView2Adapter.UCWebView2Container();
            this.SuspendLayout();
            // 
            // WebBrowser
            // 
            this.WebBrowser.Dock = System.Windows.Forms.DockStyle.Fill;
            this.WebBrowser.IsAvailableBrowserWarnMessages = false;
            this.WebBrowser.IsAvailableConsoleMessages = false;
            this.WebBrowser.IsAvailableRuntimeErrorMessages = true;
            this.WebBrowser.IsBuiltInErrorPageEnabled = false;
            this.WebBrowser.IsWebBrowserContextMenuAvailable = true;
            this.WebBrowser.Location = new System.Drawing.Point(0, 0);
            this.WebBrowser.Name = "WebBrowser";
            this.WebBrowser.ObjectForScriptingName = "external";
            this.WebBrowser.Size = new System.Drawing.Size(604, 451);
            this.WebBrowser.TabIndex = 0;
            this.WebBrowser.UserAgent = "";
            // 
            // FormStatementProps
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(604, 451);
            this.Controls.Add(this.WebBrowser);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormStatementProps";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Заявление кредитора";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormStatementProps_FormClosing);
            this.Load += new System.EventHandler(this.FormStatementProps_Load);
            this.ResumeLayout(false);

        }

        #endregion
    }
}
