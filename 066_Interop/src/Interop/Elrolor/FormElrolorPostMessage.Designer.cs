namespace Interop.Elrolor
{
    partial class FormElrolorPostMessage
    {
       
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormElrolorPostMessage));
            this.infoTextBox = new System.Windows.Forms.TextBox();
            this.webBrowser = new GARTARO.WebView2Adapter.UCWebView2Container();
            this.SuspendLayout();
            // 
            // infoTextBox
            // 
            this.infoTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.infoTextBox.Location = new System.Drawing.Point(12, 12);
            this.infoTextBox.Name = "infoBox";
            this.infoTextBox.ReadOnly = true;
            this.infoTextBox.Size = new System.Drawing.Size(987, 20);
            this.infoTextBox.TabIndex = 11;
            // 
            // webBrowser
            // 
            this.webBrowser.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.webBrowser.IsAvailableBrowserWarnMessages = false;
            this.webBrowser.IsAvailableConsoleMessages = false;
            this.webBrowser.IsAvailableRuntimeErrorMessages = true;
            this.webBrowser.IsWebBrowserContextMenuAvailable = false;
            this.webBrowser.Location = new System.Drawing.Point(12, 39);
            this.webBrowser.Name = "webBrowser";
            this.webBrowser.Size = new System.Drawing.Size(987, 630);
            this.webBrowser.TabIndex = 12;
            this.webBrowser.UserAgent = "";
            this.webBrowser.NavigationStarting += this.webBrowser_NavigationStarting;
            this.webBrowser.NavigationCompleted += this.webBrowser_NavigationCompleted;
            this.webBrowser.NewWindowRequested += this.webBrowser_NewWindowRequested;
            // 
            // FormElrolorPostMessage
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.MediumSeaGreen;
            this.ClientSize = new System.Drawing.Size(1011, 681);
            this.Controls.Add(this.webBrowser);
            this.Controls.Add(this.infoTextBox);            
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimumSize = new System.Drawing.Size(810, 720);
            this.Name = "FormElrolorPostMessage";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Заполнение полей на сайтах данными из программы LORDATEC";
            this.FormClosing += this.FormElrolorPostMessage_FormClosing;
            this.Load += this.FormElrolorPostMessage_Load;
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
        internal System.Windows.Forms.TextBox infoTextBox;
        private GARTARO.WebView2Adapter.UCWebView2Container webBrowser;
    }
}
