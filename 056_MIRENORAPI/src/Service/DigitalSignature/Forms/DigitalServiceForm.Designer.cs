using Microsoft.Web.WebView2.WinForms;
using System.ComponentModel;

namespace MIRENOR.API.Service.DigitalSignature.Forms
{
    partial class DigitalServiceForm
    {
        private IContainer components = null;
        private WebView2 UCwebView2Container;

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            UCwebView2Container = new WebView2();
            ((ISupportInitialize)UCwebView2Container).BeginInit();
            SuspendLayout();
            // 
            // UCwebView2Container
            // 
            UCwebView2Container.AllowExternalDrop = true;
            UCwebView2Container.CreationProperties = null;
            UCwebView2Container.DefaultBackgroundColor = System.Drawing.Color.White;
            UCwebView2Container.Dock = System.Windows.Forms.DockStyle.Fill;
            UCwebView2Container.Location = new System.Drawing.Point(0, 0);
            UCwebView2Container.Name = "UCwebView2Container";
            UCwebView2Container.Size = new System.Drawing.Size(594, 221);
            UCwebView2Container.TabIndex = 0;
            UCwebView2Container.ZoomFactor = 1D;
            // 
            // DigitalServiceForm
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(594, 221);
            Controls.Add(UCwebView2Container);
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "DigitalServiceForm";
            ShowInTaskbar = false;
            StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            Text = "Подписание электронной подписью";
            Load += DigitalService_Load;
            ((ISupportInitialize)UCwebView2Container).EndInit();
            ResumeLayout(false);
        }

        #endregion
    }
}
