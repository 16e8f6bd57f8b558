namespace GARTARO.PacketRequest.Forms
{
    partial class DebtorSpousePacketRequestForm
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
            this.ucWebView2Container = new GARTARO.WebView2Adapter.UCWebView2Container();
            this.SuspendLayout();
            // 
            // ucWebView2Container
            // 
            this.ucWebView2Container.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ucWebView2Container.IsAvailableBrowserWarnMessages = false;
            this.ucWebView2Container.IsAvailableConsoleMessages = true;
            this.ucWebView2Container.IsAvailableRuntimeErrorMessages = true;
            this.ucWebView2Container.IsWebBrowserContextMenuAvailable = false;
            this.ucWebView2Container.Location = new System.Drawing.Point(0, 0);
            this.ucWebView2Container.Name = "ucWebView2Container";
            this.ucWebView2Container.Size = new System.Drawing.Size(1584, 851);
            this.ucWebView2Container.TabIndex = 0;
            this.ucWebView2Container.UserAgent = "";
            // 
            // DebtorSpousePacketRequestForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1584, 851);
            this.Controls.Add(this.ucWebView2Container);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(1024, 768);
            this.Name = "DebtorSpousePacketRequestForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Пакетная генерация запросов";
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.DebtorSpousePacketRequestForm_FormClosed);
            this.Load += new System.EventHandler(this.DebtorSpousePacketRequestForm_Load);
            this.ResumeLayout(false);

        }

        #endregion

        private GARTARO.WebView2Adapter.UCWebView2Container ucWebView2Container;
    }
}
