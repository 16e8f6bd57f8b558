namespace GARTARO.MassReport.Forms
{
    partial class FormMassReport
    {
        private System.ComponentModel.IContainer components = null;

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
            this.ucWebView2 = new GARTARO.WebView2Adapter.UCWebView2Container();
            this.SuspendLayout();
            // 
            // ucWebView2
            // 
            this.ucWebView2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ucWebView2.IsAvailableBrowserWarnMessages = false;
            this.ucWebView2.IsAvailableConsoleMessages = true;
            this.ucWebView2.IsAvailableRuntimeErrorMessages = true;
            this.ucWebView2.IsBuiltInErrorPageEnabled = false;
            this.ucWebView2.IsWebBrowserContextMenuAvailable = false;
            this.ucWebView2.Location = new System.Drawing.Point(0, 0);
            this.ucWebView2.Name = "ucWebView2";
            this.ucWebView2.ObjectForScriptingName = "external";
            this.ucWebView2.Size = new System.Drawing.Size(944, 721);
            this.ucWebView2.TabIndex = 0;
            this.ucWebView2.UserAgent = "";
            // 
            // FormMassReport
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(950, 721);
            this.Controls.Add(this.ucWebView2);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormMassReport";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Ежеквартальные отчеты о деятельности АУ";
            this.Load += new System.EventHandler(this.FormMassReport_Load);
            this.ResumeLayout(false);

        }

        #endregion

        private GARTARO.WebView2Adapter.UCWebView2Container ucWebView2;
    }
}
