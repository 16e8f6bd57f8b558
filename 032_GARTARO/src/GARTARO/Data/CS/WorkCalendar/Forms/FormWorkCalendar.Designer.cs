namespace GARTARO.Data.CS.WorkCalendar.Forms
{
    partial class FormWorkCalendar
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private GARTARO.WebView2Adapter.UCWebView2Container ucWebView2Container;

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
            this.ucWebView2Container = new GARTARO.WebView2Adapter.UCWebView2Container();
            this.SuspendLayout();
            // 
            // ucWebView2Container
            // 
            this.ucWebView2Container.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ucWebView2Container.IsAvailableBrowserWarnMessages = false;
            this.ucWebView2Container.IsAvailableConsoleMessages = false;
            this.ucWebView2Container.IsAvailableRuntimeErrorMessages = true;
            this.ucWebView2Container.IsBuiltInErrorPageEnabled = false;
            this.ucWebView2Container.IsWebBrowserContextMenuAvailable = false;
            this.ucWebView2Container.Location = new System.Drawing.Point(0, 0);
            this.ucWebView2Container.Name = "ucWebView2Container";
            this.ucWebView2Container.ObjectForScriptingName = "external";
            this.ucWebView2Container.Size = new System.Drawing.Size(620, 842);
            this.ucWebView2Container.TabIndex = 0;
            this.ucWebView2Container.UserAgent = "";
            this.ucWebView2Container.Load += new System.EventHandler(this.FormWorkCalendar_Load);
            // 
            // FormWorkCalendar
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(620, 842);
            this.Controls.Add(this.ucWebView2Container);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormWorkCalendar";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Календарь";
            this.ResumeLayout(false);
        }

        #endregion
    }
}
