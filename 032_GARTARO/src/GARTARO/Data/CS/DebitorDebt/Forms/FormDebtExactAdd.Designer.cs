namespace GARTARO.Data.CS.DebitorDebt.Forms
{
	partial class FormDebtExactAdd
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
			this.wbExactAdd = new System.Windows.Forms.WebBrowser();
			this.SuspendLayout();
			this.wbExactAdd.Dock = System.Windows.Forms.DockStyle.Fill;
			this.wbExactAdd.Location = new System.Drawing.Point(0, 0);
			this.wbExactAdd.MinimumSize = new System.Drawing.Size(20, 20);
			this.wbExactAdd.Name = "wbExactAdd";
			this.wbExactAdd.Size = new System.Drawing.Size(800, 450);
			this.wbExactAdd.TabIndex = 0;
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.ClientSize = new System.Drawing.Size(800, 450);
			this.Controls.Add(this.wbExactAdd);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FormDebtExactAdd";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Добавление взыскания дебиторской задолженности";
			this.Load += new System.EventHandler(this.FormDebtExactAdd_Load);
			this.ResumeLayout(false);
		}

		private System.Windows.Forms.WebBrowser wbExactAdd;
	}
}
