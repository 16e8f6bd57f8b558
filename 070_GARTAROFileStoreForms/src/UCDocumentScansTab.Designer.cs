using GARTARO.WebView2Adapter;

namespace GARTARO.FileStore.Forms
{
    partial class UCDocumentScansTab
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        #region Windows Form Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.browser = new GARTARO.WebView2Adapter.UCWebView2Container();
            this.SuspendLayout();
            // 
            // browser
            // 
            this.browser.Dock = System.Windows.Forms.DockStyle.Fill;
            this.browser.IsAvailableBrowserWarnMessages = false;
            this.browser.IsAvailableConsoleMessages = true;
            this.browser.IsAvailableRuntimeErrorMessages = true;
            this.browser.IsBuiltInErrorPageEnabled = false;
            this.browser.IsWebBrowserContextMenuAvailable = false;
            this.browser.Location = new System.Drawing.Point(0, 0);
            this.browser.Margin = new System.Windows.Forms.Padding(0);
            this.browser.Name = "browser";
            this.browser.ObjectForScriptingName = "external";
            this.browser.Size = new System.Drawing.Size(500, 300);
            this.browser.TabIndex = 0;
            this.browser.UserAgent = "";
            // 
            // UCDocumentScansTab
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
            this.Controls.Add(this.browser);
            this.Margin = new System.Windows.Forms.Padding(0);
            this.Name = "UCDocumentScansTab";
            this.Size = new System.Drawing.Size(500, 300);
            this.Load += new System.EventHandler(this.UCDocumentScansTab_Load);
            this.ResumeLayout(false);

        }

        #endregion

        private UCWebView2Container browser;
    }
}
