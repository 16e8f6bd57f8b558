namespace GARTARO.MailMark.Forms
{
    partial class MailInMarkForm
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
            ucWebView2Container = new GARTARO.WebView2Adapter.UCWebView2Container();
            SuspendLayout();
            // 
            // ucWebView2Container
            // 
            ucWebView2Container.Dock = System.Windows.Forms.DockStyle.Fill;
            ucWebView2Container.IsAvailableBrowserWarnMessages = false;
            ucWebView2Container.IsAvailableConsoleMessages = true;
            ucWebView2Container.IsAvailableRuntimeErrorMessages = true;
            ucWebView2Container.IsBuiltInErrorPageEnabled = false;
            ucWebView2Container.IsWebBrowserContextMenuAvailable = false;
            ucWebView2Container.Location = new System.Drawing.Point(0, 0);
            ucWebView2Container.Name = "ucWebView2Container";
            ucWebView2Container.ObjectForScriptingName = "external";
            ucWebView2Container.Size = new System.Drawing.Size(694, 311);
            ucWebView2Container.TabIndex = 0;
            ucWebView2Container.UserAgent = "";
            // 
            // MailInMarkForm
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            ClientSize = new System.Drawing.Size(694, 311);
            Controls.Add(ucWebView2Container);
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "MailInMarkForm";
            ShowInTaskbar = false;
            StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            Text = "Настройка меток для входящей корреспонденции";
            Load += new System.EventHandler(MailInMarkForm_Load);
            ResumeLayout(false);
        }

        #endregion

        private WebView2Adapter.UCWebView2Container ucWebView2Container;
    }
}
