using GARTARO.WebView2Adapter;

namespace GARTARO.FileStore.Forms
{
    partial class AddSimpleDocumentForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.browser = new UCWebView2Container();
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
            this.browser.Size = new System.Drawing.Size(559, 209);
            this.browser.TabIndex = 0;
            this.browser.UserAgent = "";
            // 
            // AddSimpleDocumentForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(559, 209);
            this.Controls.Add(this.browser);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AddSimpleDocumentForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Добавление документа";
            this.Load += new System.EventHandler(this.SimpleSelectDocumentForm_Load);
            this.ResumeLayout(false);

        }

        #endregion

        private UCWebView2Container browser;
    }
}
