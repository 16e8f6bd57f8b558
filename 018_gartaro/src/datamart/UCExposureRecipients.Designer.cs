namespace gartaro.datamart
{
    partial class UCExposureRecipients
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

        private void InitializeComponent()
        {
            this.linkLabelRecipients = new System.Windows.Forms.LinkLabel();
            this.SuspendLayout();
            // 
            // linkLabelRecipients
            // 
            this.linkLabelRecipients.AutoEllipsis = true;
            this.linkLabelRecipients.AutoSize = true;
            this.linkLabelRecipients.Location = new System.Drawing.Point(0, 0);
            this.linkLabelRecipients.MaximumSize = new System.Drawing.Size(150, 0);
            this.linkLabelRecipients.Name = "linkLabelRecipients";
            this.linkLabelRecipients.Size = new System.Drawing.Size(137, 26);
            this.linkLabelRecipients.TabIndex = 0;
            this.linkLabelRecipients.TabStop = true;
            this.linkLabelRecipients.Text = "Кликните, чтобы указать получателя информации!";
            this.linkLabelRecipients.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkLabelMounthAndTime_LinkClicked);
            // 
            // UCExposureRecipients
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.linkLabelRecipients);
            this.Name = "UCExposureRecipients";
            this.Resize += new System.EventHandler(this.resized);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.LinkLabel linkLabelRecipients;
    }
}
