namespace GARTARO.Data.CS.DebitorDebt.Forms
{
	partial class FormDebtExact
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
			this.wbExact = new System.Windows.Forms.WebBrowser();
			this.SuspendLayout();
			this.wbExact.Dock = System.Windows.Forms.DockStyle.Fill;
			this.wbExact.Location = new System.Drawing.Point(0, 0);
			this.wbExact.MinimumSize = new System.Drawing.Size(20, 20);
			this.wbExact.Name = "wbExact";
			this.wbExact.Size = new System.Drawing.Size(700, 471);
			this.wbExact.TabIndex = 0;
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.ClientSize = new System.Drawing.Size(700, 471);
			this.Controls.Add(this.wbExact);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FormDebtExact";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Взыскание дебиторской задолженности";
			this.Load += new System.EventHandler(this.FormDebtExact_Load);
			this.ResumeLayout(false);
		}

		private System.Windows.Forms.WebBrowser wbExact;
	}
}
