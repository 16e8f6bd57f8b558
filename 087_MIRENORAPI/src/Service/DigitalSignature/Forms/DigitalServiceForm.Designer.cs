namespace MIRENOR.API.Service.DigitalSignature.Forms
{
    partial class DigitalServiceForm
    {
        private System.ComponentModel.IContainer components = null;

        private Microsoft.Web.WebView2.WinForms.WebView2 UCwebView2Container;

        private void InitializeComponent()
        {
            this.UCwebView2Container = new Microsoft.Web.WebView2.WinForms.WebView2();
            ((System.ComponentModel.ISupportInitialize)(this.UCwebView2Container)).BeginInit();
            this.SuspendLayout();
            // 
            // UCwebView2Container
            // 
            this.UCwebView2Container.AllowExternalDrop = true;
            this.UCwebView2Container.CreationProperties = null;
            this.UCwebView2Container.DefaultBackgroundColor = System.Drawing.Color.White;
            this.UCwebView2Container.Dock = System.Windows.Forms.DockStyle.Fill;
            this.UCwebView2Container.Location = new System.Drawing.Point(0, 0);
            this.UCwebView2Container.Name = "UCwebView2Container";
            this.UCwebView2Container.Size = new System.Drawing.Size(594, 221);
            this.UCwebView2Container.TabIndex = 0;
            this.UCwebView2Container.ZoomFactor = 1D;
            // 
            // DigitalServiceForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(594, 221);
            this.Controls.Add(this.UCwebView2Container);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "DigitalServiceForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Подписание электронной подписью";
            this.Load += new System.EventHandler(this.DigitalService_Load);
            ((System.ComponentModel.ISupportInitialize)(this.UCwebView2Container)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
