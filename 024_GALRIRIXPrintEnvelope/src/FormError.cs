/*
 * Shows an exception in a dialog. The form is first shrunk to only its top panel, and Load fills
 * in the messages and a detail log. Toggling the details button grows or shrinks the window, and
 * the close button dismisses it through its Cancel result.
 */
using System;
using System.Resources;
using System.Windows.Forms;

namespace GALRIRIX.PrintEnvelope
{
	public class FormError : Form
	{
		internal Panel pnlDetail;
		internal TextBox txtDetail;
		internal Panel pnlMain;
		internal Label lblInnerMsg;
		internal PictureBox PictureBox1;
		internal Label lblMessage;
		internal CheckBox chkDetails;
		internal Label Label1;
		internal Button btnClose;
		private System.ComponentModel.Container components;
		protected Exception m_Exception;

        public FormError()
        {
            InitializeComponent();
        }

		/// <summary>
		/// Stores the exception that Load reads, so the form must be built through this
		/// constructor.
		/// </summary>
		public FormError(Exception ex)
		: this()
		{
			m_Exception = ex;
			Text = "Ошибка — " + System.Windows.Forms.Application.ProductName;
			CenterToScreen();
			// вычитаем разницу высоты расширенной и обычной форм
			Height -= (ClientSize.Height - 8 - pnlMain.Height);
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (!(components == null))
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			ResourceManager resources = new ResourceManager(typeof(FormError));
			this.pnlDetail = new Panel();
			this.txtDetail = new TextBox();
			this.pnlMain = new Panel();
			this.lblInnerMsg = new Label();
			this.PictureBox1 = new PictureBox();
			this.lblMessage = new Label();
			this.chkDetails = new CheckBox();
			this.Label1 = new Label();
			this.btnClose = new Button();
			this.pnlDetail.SuspendLayout();
			this.pnlMain.SuspendLayout();
			this.SuspendLayout();
			//
			// pnlDetail
			//
			this.pnlDetail.Controls.Add(this.txtDetail);
			this.pnlDetail.Dock = DockStyle.Fill;
			this.pnlDetail.DockPadding.Bottom = 8;
			this.pnlDetail.DockPadding.Top = 8;
			this.pnlDetail.Location = new System.Drawing.Point(8, 136);
			this.pnlDetail.Name = "pnlDetail";
			this.pnlDetail.Size = new System.Drawing.Size(550, 283);
			this.pnlDetail.TabIndex = 3;
			//
			// txtDetail
			//
			this.txtDetail.Dock = DockStyle.Fill;
			this.txtDetail.Location = new System.Drawing.Point(0, 8);
			this.txtDetail.Multiline = true;
			this.txtDetail.Name = "txtDetail";
			this.txtDetail.ReadOnly = true;
			this.txtDetail.ScrollBars = ScrollBars.Vertical;
			this.txtDetail.Size = new System.Drawing.Size(550, 267);
			this.txtDetail.TabIndex = 1;
			this.txtDetail.Text = "";
			//
			// pnlMain
			//
			this.pnlMain.Controls.Add(this.lblInnerMsg);
			this.pnlMain.Controls.Add(this.PictureBox1);
			this.pnlMain.Controls.Add(this.lblMessage);
			this.pnlMain.Controls.Add(this.chkDetails);
			this.pnlMain.Controls.Add(this.Label1);
			this.pnlMain.Controls.Add(this.btnClose);
			this.pnlMain.Dock = DockStyle.Top;
			this.pnlMain.Location = new System.Drawing.Point(8, 8);
			this.pnlMain.Name = "pnlMain";
			this.pnlMain.Size = new System.Drawing.Size(550, 128);
			this.pnlMain.TabIndex = 2;
			//
			// lblInnerMsg
			//
			this.lblInnerMsg.BackColor = System.Drawing.SystemColors.Control;
			this.lblInnerMsg.Location = new System.Drawing.Point(72, 56);
			this.lblInnerMsg.Name = "lblInnerMsg";
			this.lblInnerMsg.Size = new System.Drawing.Size(470, 36);
			this.lblInnerMsg.TabIndex = 5;
			this.lblInnerMsg.UseMnemonic = false;
			//
			// PictureBox1
			//
			this.PictureBox1.Image = (System.Drawing.Image) (resources.GetObject("PictureBox1.Image"));
			this.PictureBox1.Location = new System.Drawing.Point(10, 8);
			this.PictureBox1.Name = "PictureBox1";
			this.PictureBox1.Size = new System.Drawing.Size(38, 32);
			this.PictureBox1.TabIndex = 4;
			this.PictureBox1.TabStop = false;
			//
			// lblMessage
			//
			this.lblMessage.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, System.Convert.ToByte(204));
			this.lblMessage.Location = new System.Drawing.Point(72, 24);
			this.lblMessage.Name = "lblMessage";
			this.lblMessage.Size = new System.Drawing.Size(470, 32);
			this.lblMessage.TabIndex = 3;
			this.lblMessage.Text = "[Описание ошибки]";
			this.lblMessage.UseMnemonic = false;
			//
			// chkDetails
			//
			this.chkDetails.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
			this.chkDetails.Appearance = Appearance.Button;
			this.chkDetails.FlatStyle = FlatStyle.System;
			this.chkDetails.Location = new System.Drawing.Point(0, 96);
			this.chkDetails.Name = "chkDetails";
			this.chkDetails.Size = new System.Drawing.Size(120, 24);
			this.chkDetails.TabIndex = 2;
			this.chkDetails.Text = "Подробнее";
			this.chkDetails.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			//
			// Label1
			//
			this.Label1.AutoSize = true;
			this.Label1.Location = new System.Drawing.Point(72, 4);
			this.Label1.Name = "Label1";
			this.Label1.Size = new System.Drawing.Size(177, 17);
			this.Label1.TabIndex = 1;
			this.Label1.Text = "В приложении возникла ошибка.";
			//
			// btnClose
			//
			this.btnClose.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
			this.btnClose.DialogResult = DialogResult.Cancel;
			this.btnClose.FlatStyle = FlatStyle.System;
			this.btnClose.Location = new System.Drawing.Point(427, 96);
			this.btnClose.Name = "btnClose";
			this.btnClose.Size = new System.Drawing.Size(120, 23);
			this.btnClose.TabIndex = 0;
			this.btnClose.Text = "Продолжить";
			this.chkDetails.CheckedChanged += new System.EventHandler(btnClose_Click);
			// 
			// AcceptButton
			// 
			this.AcceptButton = this.btnClose;
			//
			// FormError
			//
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 14);
			this.CancelButton = this.btnClose;
			this.ClientSize = new System.Drawing.Size(566, 427);
			this.Controls.Add(this.pnlDetail);
			this.Controls.Add(this.pnlMain);
			this.DockPadding.All = 8;
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, System.Convert.ToByte(204));
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FormError";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.Manual;
			this.Tag = "Ошибка";
			this.Text = "FormError";
			this.Load += new System.EventHandler(FormError_Load);
			this.pnlDetail.ResumeLayout(false);
			this.pnlMain.ResumeLayout(false);
			this.ResumeLayout(false);
		}

		private void FormError_Load(System.Object sender, System.EventArgs e)
		{	
			lblMessage.Text = m_Exception.Message;
			if (m_Exception.InnerException != null)
			{
				lblInnerMsg.Text = m_Exception.InnerException.Message;
			}
			// The lines are appended in a fixed order: time, full exception text, product, OS,
			// runtime.
			txtDetail.Text += System.DateTime.Now + "\r\n";
			txtDetail.Text += m_Exception + "\r\n";
			txtDetail.Text += "App: " + System.Windows.Forms.Application.ProductName + " " + System.Windows.Forms.Application.ProductVersion + "\r\n";
			txtDetail.Text += "OS:  " + System.Environment.OSVersion + "\r\n";
			txtDetail.Text += "CLR: " + System.Environment.Version + "\r\n";
			txtDetail.Text += "\r\n";
		}

		private void btnClose_Click(System.Object sender, System.EventArgs e)
		{
			// This runs on every toggle of the details button, since it is wired to
			// CheckedChanged. Checked adds 2 × 128 = 256 pixels at the designed size, and
			// unchecked removes the same amount.
			int n = pnlMain.Height * 2;
			if (!chkDetails.Checked) n = -n;
			Height += n;
		}
	}
}
