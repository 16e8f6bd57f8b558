/*
 * Error dialog that logs an exception when it loads and shows its message and inner message. A
 * collapsible details box holds the time, the full exception text and the application, OS and CLR
 * versions. The constructors store the exception and shrink the form so only the top panel shows,
 * and the Details toggle grows or shrinks it again. Load reads _Exception, so the form needs an
 * exception before it is shown.
 */
using System;
using System.Drawing;
using log4net;
using System.ComponentModel;
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace OBVEVO.Common.CS.Forms
{
	public class FormErrorCS : System.Windows.Forms.Form
	{
		private ILog log = LogManager.GetLogger(typeof(FormErrorCS));
        private Exception _Exception;
        private bool m_IsEnglish = false;
        private Button btnContinue;
        private Label lblMessage;
        private Label Label1;
        private Panel pnlMain;
        private CheckBox chkDetails;
        private Panel pnlDetail;
        private TextBox txtDetail;
        private PictureBox PictureBox1;
        private Label lblInnerMsg;
        private Button buttonScreenCapture;
        private System.ComponentModel.Container components = null;

		public FormErrorCS()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		public FormErrorCS(Exception exception)
			: this()
		{
			_Exception = exception;

			this.Text = "Ошибка ― " + Application.ProductName;
            // Removes the client space below the top panel plus its 8-pixel padding: with the
            // designer sizes, 427 - 8 - 128 = 291 is cut, leaving 136 pixels, which is the padding
            // plus the panel.
            this.Height = this.Height - (ClientSize.Height - 8 - pnlMain.Height);
		}
        public FormErrorCS(Exception exception, bool isEnglish)
            : this()
        {
            m_IsEnglish = isEnglish;

            // This constructor sets English captions over the Russian captions set in the
            // designer; the title below is set the same way.
            Label1.Text = "The application throw an exception.";
            chkDetails.Text = "Detail";
            buttonScreenCapture.Text = "Screen shot";
            btnContinue.Text = "Continue";

            _Exception = exception;

            this.Text = "Error ― " + Application.ProductName;
            this.Height = this.Height - (ClientSize.Height - 8 - pnlMain.Height);
        }

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
            System.Resources.ResourceManager resourceManager = new System.Resources.ResourceManager(typeof(FormErrorCS));
            this.pnlMain = new System.Windows.Forms.Panel();
            this.lblInnerMsg = new System.Windows.Forms.Label();
            this.PictureBox1 = new System.Windows.Forms.PictureBox();
            this.lblMessage = new System.Windows.Forms.Label();
            this.chkDetails = new System.Windows.Forms.CheckBox();
            this.Label1 = new System.Windows.Forms.Label();
            this.btnContinue = new System.Windows.Forms.Button();
            this.pnlDetail = new System.Windows.Forms.Panel();
            this.txtDetail = new System.Windows.Forms.TextBox();
            this.buttonScreenCapture = new System.Windows.Forms.Button();
            this.pnlMain.SuspendLayout();
            this.pnlDetail.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.buttonScreenCapture);
            this.pnlMain.Controls.Add(this.lblInnerMsg);
            this.pnlMain.Controls.Add(this.PictureBox1);
            this.pnlMain.Controls.Add(this.lblMessage);
            this.pnlMain.Controls.Add(this.chkDetails);
            this.pnlMain.Controls.Add(this.Label1);
            this.pnlMain.Controls.Add(this.btnContinue);
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlMain.Location = new System.Drawing.Point(8, 8);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.Size = new System.Drawing.Size(550, 128);
            this.pnlMain.TabIndex = 0;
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
            this.PictureBox1.Image = ((System.Drawing.Image)(resourceManager.GetObject("PictureBox1.Image")));
            this.PictureBox1.Location = new System.Drawing.Point(10, 8);
            this.PictureBox1.Name = "PictureBox1";
            this.PictureBox1.Size = new System.Drawing.Size(38, 32);
            this.PictureBox1.TabIndex = 4;
            this.PictureBox1.TabStop = false;
            // 
            // lblMessage
            // 
            this.lblMessage.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.lblMessage.Location = new System.Drawing.Point(72, 24);
            this.lblMessage.Name = "lblMessage";
            this.lblMessage.Size = new System.Drawing.Size(470, 32);
            this.lblMessage.TabIndex = 3;
            this.lblMessage.Text = "[Описание ошибки]";
            this.lblMessage.UseMnemonic = false;
            // 
            // chkDetails
            // 
            this.chkDetails.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.chkDetails.Appearance = System.Windows.Forms.Appearance.Button;
            this.chkDetails.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.chkDetails.Location = new System.Drawing.Point(0, 96);
            this.chkDetails.Name = "chkDetails";
            this.chkDetails.Size = new System.Drawing.Size(120, 24);
            this.chkDetails.TabIndex = 2;
            this.chkDetails.Text = "Подробнее";
            this.chkDetails.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.chkDetails.CheckedChanged += new System.EventHandler(this.chkDetails_CheckedChanged);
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
            // btnContinue
            // 
            this.btnContinue.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnContinue.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnContinue.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnContinue.Location = new System.Drawing.Point(427, 96);
            this.btnContinue.Name = "btnClose";
            this.btnContinue.Size = new System.Drawing.Size(120, 24);
            this.btnContinue.TabIndex = 0;
            this.btnContinue.Text = "Продолжить";
            // 
            // pnlDetail
            // 
            this.pnlDetail.Controls.Add(this.txtDetail);
            this.pnlDetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlDetail.DockPadding.Bottom = 8;
            this.pnlDetail.DockPadding.Top = 8;
            this.pnlDetail.Location = new System.Drawing.Point(8, 136);
            this.pnlDetail.Name = "pnlDetail";
            this.pnlDetail.Size = new System.Drawing.Size(550, 283);
            this.pnlDetail.TabIndex = 1;
            // 
            // txtDetail
            // 
            this.txtDetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtDetail.Location = new System.Drawing.Point(0, 8);
            this.txtDetail.Multiline = true;
            this.txtDetail.Name = "txtDetail";
            this.txtDetail.ReadOnly = true;
            this.txtDetail.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.txtDetail.Size = new System.Drawing.Size(550, 267);
            this.txtDetail.TabIndex = 1;
            this.txtDetail.Text = "";
            this.txtDetail.WordWrap = false;
            // 
            // buttonScreenCapture
            // 
            this.buttonScreenCapture.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.buttonScreenCapture.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.buttonScreenCapture.Location = new System.Drawing.Point(136, 96);
            this.buttonScreenCapture.Name = "buttonScreenCapture";
            this.buttonScreenCapture.Size = new System.Drawing.Size(120, 24);
            this.buttonScreenCapture.TabIndex = 6;
            this.buttonScreenCapture.Text = "Снимок экрана";
            this.buttonScreenCapture.Click += new System.EventHandler(this.OnButtonScreenCapture_Click);
            // 
            // FormErrorCS
            // 
            this.AcceptButton = this.btnContinue;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 14);
            this.CancelButton = this.btnContinue;
            this.ClientSize = new System.Drawing.Size(566, 427);
            this.Controls.Add(this.pnlDetail);
            this.Controls.Add(this.pnlMain);
            this.DockPadding.All = 8;
            this.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormError";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Ошибка";
            this.Load += new System.EventHandler(this.Form1_Load);
            this.KeyUp += new System.Windows.Forms.KeyEventHandler(this.OnKeyUp);
            this.pnlMain.ResumeLayout(false);
            this.pnlDetail.ResumeLayout(false);
            this.ResumeLayout(false);

		}

		private void Form1_Load(object sender, EventArgs e)
		{
		    // The screen capture button is always hidden here; Ctrl+Z in OnKeyUp still reaches its
		    // handler.
		    buttonScreenCapture.Visible = false;
			log.Error(_Exception.Message, _Exception);
            lblMessage.Text = _Exception.Message;

            if (_Exception.InnerException != null)
                lblInnerMsg.Text = _Exception.InnerException.Message;

			// Appends to the details text: a timestamp line and then the exception's full ToString
			// output.
			txtDetail.Text += string.Format("{0}\r\n{1}\r\n", DateTime.Now, _Exception.ToString());
            // When the inner exception is a TargetInvocationException that wraps another
            // exception, its full text is added under the inner message.
            if (_Exception.InnerException is System.Reflection.TargetInvocationException)
            {
                System.Reflection.TargetInvocationException TIexp = (System.Reflection.TargetInvocationException)_Exception.InnerException;
                if (TIexp.InnerException != null)
                    lblInnerMsg.Text += string.Format("\r\n{0}\r\n\r\n", TIexp.ToString());
            }
            txtDetail.Text += string.Format("App: {0} {1}\r\nOS:  {2}\r\nCLR: {3}",
					Application.ProductName, 
					Application.ProductVersion, 
					Environment.OSVersion.ToString(),
					Environment.Version.ToString());

			WinAPI.MessageBeep(unchecked((int)0xFFFFFFFF));
		}

		private void chkDetails_CheckedChanged(object sender, System.EventArgs e)
		{
			// The toggle adds or removes the same amount, twice the panel height (256 with the
			// designer's 128). Repeated toggling therefore returns the form to its collapsed
			// height.
			this.Height += ( chkDetails.Checked ? +( pnlMain.Height * 2 ) : -( pnlMain.Height * 2 ) ); 
		}

    private void OnButtonScreenCapture_Click(object sender, System.EventArgs e)
    {
    }

    private void OnKeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
    {
      // KeyPreview is set in the designer, so the form sees Ctrl+Z even when a child control has
      // focus.
      if (e.Control && e.KeyCode == Keys.Z)
        OnButtonScreenCapture_Click(buttonScreenCapture, System.EventArgs.Empty);
    }
	}
} // OBVEVO.Common.CS.Forms

// ------------ OBVEVO.Common.CS.Forms.FormErrorCS.cs ---
