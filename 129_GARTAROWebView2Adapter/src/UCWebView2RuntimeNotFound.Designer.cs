namespace GARTARO.WebView2Adapter
{
	partial class UCWebView2RuntimeNotFound
	{
		/// <summary>
		/// Обязательная переменная конструктора
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		private System.Windows.Forms.TableLayoutPanel tblContent;
		private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
		private System.Windows.Forms.LinkLabel lnkWebViewRuntime;
		private System.Windows.Forms.Label lblTitle;

		/// <summary>
		/// Освободить все используемые ресурсы
		/// </summary>
		/// <param name="disposing">true, если управляемые ресурсы должны быть удалены</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Код, автоматически созданный конструктором компонентов

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UCWebView2RuntimeNotFound));
			this.tblContent = new System.Windows.Forms.TableLayoutPanel();
			this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
			this.lnkWebViewRuntime = new System.Windows.Forms.LinkLabel();
			this.lblTitle = new System.Windows.Forms.Label();
			this.tblContent.SuspendLayout();
			this.tableLayoutPanel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// tblContent
			// 
			this.tblContent.ColumnCount = 1;
			this.tblContent.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
			this.tblContent.Controls.Add(this.tableLayoutPanel1, 0, 0);
			this.tblContent.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tblContent.Location = new System.Drawing.Point(0, 0);
			this.tblContent.Name = "tblContent";
			this.tblContent.RowCount = 1;
			this.tblContent.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
			this.tblContent.Size = new System.Drawing.Size(611, 364);
			this.tblContent.TabIndex = 0;
			// 
			// tableLayoutPanel1
			// 
			this.tableLayoutPanel1.ColumnCount = 1;
			this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tableLayoutPanel1.Controls.Add(this.lnkWebViewRuntime, 0, 1);
			this.tableLayoutPanel1.Controls.Add(this.lblTitle, 0, 0);
			this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tableLayoutPanel1.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.tableLayoutPanel1.Location = new System.Drawing.Point(3, 3);
			this.tableLayoutPanel1.Name = "tableLayoutPanel1";
			this.tableLayoutPanel1.RowCount = 2;
			this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tableLayoutPanel1.Size = new System.Drawing.Size(605, 358);
			this.tableLayoutPanel1.TabIndex = 0;
			// 
			// lnkWebViewRuntime
			// 
			this.lnkWebViewRuntime.ActiveLinkColor = System.Drawing.Color.FromArgb(199, 77, 76);
			this.lnkWebViewRuntime.AutoSize = true;
			this.lnkWebViewRuntime.DisabledLinkColor = System.Drawing.Color.FromArgb(199, 77, 76);
			this.lnkWebViewRuntime.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.lnkWebViewRuntime.LinkArea = new System.Windows.Forms.LinkArea(0, 0);
			this.lnkWebViewRuntime.LinkColor = System.Drawing.Color.FromArgb(199, 77, 76);
			this.lnkWebViewRuntime.Location = new System.Drawing.Point(3, 38);
			this.lnkWebViewRuntime.Name = "lnkWebViewRuntime";
			this.lnkWebViewRuntime.Padding = new System.Windows.Forms.Padding(0, 10, 0, 10);
			this.lnkWebViewRuntime.Size = new System.Drawing.Size(570, 267);
			this.lnkWebViewRuntime.TabIndex = 0;
			this.lnkWebViewRuntime.Text = resources.GetString("lnkWebViewRuntime.Text");
			this.lnkWebViewRuntime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.lnkWebViewRuntime.VisitedLinkColor = System.Drawing.Color.FromArgb(199, 77, 76);
			this.lnkWebViewRuntime.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkWebViewRuntime_LinkClicked);
			// 
			// lblTitle
			// 
			this.lblTitle.AutoSize = true;
			this.lblTitle.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.lblTitle.Location = new System.Drawing.Point(3, 0);
			this.lblTitle.Name = "lblTitle";
			this.lblTitle.Size = new System.Drawing.Size(570, 38);
			this.lblTitle.TabIndex = 1;
			this.lblTitle.Text = "Ошибка при загрузке формы. Требуется программный компонент Microsoft Edge WebView2 Runtime!";
			// 
			// UCWebView2RuntimeNotFound
			// 
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
			this.BackColor = System.Drawing.Color.White;
			this.Controls.Add(this.tblContent);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.Name = "UCWebView2RuntimeNotFound";
			this.Size = new System.Drawing.Size(611, 364);
			this.tblContent.ResumeLayout(false);
			this.tableLayoutPanel1.ResumeLayout(false);
			this.tableLayoutPanel1.PerformLayout();
			this.ResumeLayout(false);
		}

		#endregion
	}
}
