namespace gartaro.datamart
{
    partial class UCEfrsbClasses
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
            this.linkLabelClasses = new System.Windows.Forms.LinkLabel();
            this.SuspendLayout();
            // 
            // linkLabelClasses
            // 
            this.linkLabelClasses.AutoEllipsis = true;
            this.linkLabelClasses.AutoSize = true;
            this.linkLabelClasses.Location = new System.Drawing.Point(0, 0);
            this.linkLabelClasses.MaximumSize = new System.Drawing.Size(150, 0);
            this.linkLabelClasses.Name = "linkLabelClasses";
            this.linkLabelClasses.Size = new System.Drawing.Size(144, 30);
            this.linkLabelClasses.TabIndex = 0;
            this.linkLabelClasses.TabStop = true;
            this.linkLabelClasses.Text = "Не выбран ни один класс! Кликните, чтобы указать..";
            this.linkLabelClasses.UseCompatibleTextRendering = true;
            this.linkLabelClasses.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkLabelClasses_LinkClicked);
            // 
            // UCEfrsbClasses
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScroll = true;
            this.Controls.Add(this.linkLabelClasses);
            this.Name = "UCEfrsbClasses";
            this.Resize += new System.EventHandler(this.ucEfrsbClasses_Resize);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.LinkLabel linkLabelClasses;
    }
}
