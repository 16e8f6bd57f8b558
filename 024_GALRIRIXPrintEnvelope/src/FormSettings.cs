/*
 * Settings dialog that loads and saves four option controls on tabs: common options, logo, text
 * and tiled printing. DataLoad and DataSave call each control in turn, and SaveSettings then
 * persists the shared Settings. A change in any control enables Apply. Apply saves at once and
 * raises ChangeEvent, while OK saves on closing. SetTabWizard shows or hides the logo and
 * tiled-printing tabs to suit the chosen envelope size.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Printing;

namespace GALRIRIX.PrintEnvelope
{
	public class FormSettings : Form
	{
		#region Конструкторы
		/// <summary>
		/// Paper sizes and the size delegate are set before DataLoad. Change handlers are attached
		/// only after loading and disabling Apply, so change events raised during loading reach no
		/// handler and leave Apply disabled.
		/// </summary>
		public FormSettings(PrintDocument doc)
		{
			InitializeComponent();
			
			ucCommons.m_PaperSizes = doc.PrinterSettings.PaperSizes;

			ucLogoPlacement.GetSizeDelegate = new UCLogoPlacement.GetEnvelopeSizeDelegate(ucCommons.GetCurrentEnvelopeSize);
			
			DataLoad();

			btnApply.Enabled = false;

			ucCommons.ChangeEvent += 
				new UCCommons.ChangeHandler(ucCommons_ChangeEvent);

			ucLogoPlacement.ChangeEvent += 
				new UCLogoPlacement.ChangeHandler(ucLogoPlacement_ChangeEvent);

			ucPrintSomeEnv.ChangeEvent += 
				new UCPrintSomeEnv.ChangeHandler(ucPrintSomeEnv_ChangeEvent);
		}
		private void DataLoad()
		{
			ucCommons.DataLoad();
			ucLogoPlacement.DataLoad();
			ucEnvelopeText.DataLoad();
			ucPrintSomeEnv.DataLoad();
			SetTabWizard();
		}
		private void DataSave()
		{
			Settings settings = Settings.GetInstance();

			ucLogoPlacement.DataSave();
			ucCommons.DataSave();
			ucEnvelopeText.DataSave();
			ucPrintSomeEnv.DataSave();
			SetTabWizard();

			settings.SaveSettings();
		}
		#endregion

		#region Cleanup
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}
		#endregion

		#region Windows Form Designer generated code
		private System.Windows.Forms.TabControl		tabControl;
		private System.Windows.Forms.TabPage		tabPageCommon;
		private System.Windows.Forms.TabPage		tabPageLogo;
		private UCCommons			ucCommons;
		private UCLogoPlacement		ucLogoPlacement;
		private System.Windows.Forms.Button		btnOk;
		private System.Windows.Forms.Button		btnCancel;
		private System.Windows.Forms.Button		btnApply;
		private System.Windows.Forms.TabPage		tabPageText;
		private UCEnvelopeText		ucEnvelopeText;
		private System.Windows.Forms.TabPage tabPagePrintSomeEnv;
		private UCPrintSomeEnv ucPrintSomeEnv;
		private System.ComponentModel.Container 
			components = null; /// Required designer variable.

		private void InitializeComponent()
		{
			this.tabControl = new System.Windows.Forms.TabControl();
			this.tabPageCommon = new System.Windows.Forms.TabPage();
			this.tabPageLogo = new System.Windows.Forms.TabPage();
			this.tabPageText = new System.Windows.Forms.TabPage();
			this.tabPagePrintSomeEnv = new System.Windows.Forms.TabPage();
			this.btnOk = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.btnApply = new System.Windows.Forms.Button();
			this.ucCommons = new GALRIRIX.PrintEnvelope.UCCommons();
			this.ucLogoPlacement = new GALRIRIX.PrintEnvelope.UCLogoPlacement();
			this.ucEnvelopeText = new GALRIRIX.PrintEnvelope.UCEnvelopeText();
			this.ucPrintSomeEnv = new GALRIRIX.PrintEnvelope.UCPrintSomeEnv();
			this.tabControl.SuspendLayout();
			this.tabPageCommon.SuspendLayout();
			this.tabPageLogo.SuspendLayout();
			this.tabPageText.SuspendLayout();
			this.tabPagePrintSomeEnv.SuspendLayout();
			this.SuspendLayout();
			// 
			// tabControl
			// 
			this.tabControl.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.tabControl.Controls.Add(this.tabPageCommon);
			this.tabControl.Controls.Add(this.tabPageLogo);
			this.tabControl.Controls.Add(this.tabPageText);
			this.tabControl.Controls.Add(this.tabPagePrintSomeEnv);
			this.tabControl.Location = new System.Drawing.Point(0, 0);
			this.tabControl.Name = "tabControl";
			this.tabControl.SelectedIndex = 0;
			this.tabControl.Size = new System.Drawing.Size(506, 294);
			this.tabControl.TabIndex = 0;
			// 
			// tabPageCommon
			// 
			this.tabPageCommon.Controls.Add(this.ucCommons);
			this.tabPageCommon.Location = new System.Drawing.Point(4, 22);
			this.tabPageCommon.Name = "tabPageCommon";
			this.tabPageCommon.Size = new System.Drawing.Size(498, 268);
			this.tabPageCommon.TabIndex = 0;
			this.tabPageCommon.Text = "Общие";
			// 
			// tabPageLogo
			// 
			this.tabPageLogo.Controls.Add(this.ucLogoPlacement);
			this.tabPageLogo.Location = new System.Drawing.Point(4, 22);
			this.tabPageLogo.Name = "tabPageLogo";
			this.tabPageLogo.Size = new System.Drawing.Size(498, 252);
			this.tabPageLogo.TabIndex = 1;
			this.tabPageLogo.Text = "Логотип";
			// 
			// tabPageText
			// 
			this.tabPageText.Controls.Add(this.ucEnvelopeText);
			this.tabPageText.Location = new System.Drawing.Point(4, 22);
			this.tabPageText.Name = "tabPageText";
			this.tabPageText.Size = new System.Drawing.Size(498, 252);
			this.tabPageText.TabIndex = 2;
			this.tabPageText.Text = "Текст";
			// 
			// tabPagePrintSomeEnv
			// 
			this.tabPagePrintSomeEnv.BackColor = System.Drawing.SystemColors.Control;
			this.tabPagePrintSomeEnv.Controls.Add(this.ucPrintSomeEnv);
			this.tabPagePrintSomeEnv.Location = new System.Drawing.Point(4, 22);
			this.tabPagePrintSomeEnv.Name = "tabPagePrintSomeEnv";
			this.tabPagePrintSomeEnv.Padding = new System.Windows.Forms.Padding(3);
			this.tabPagePrintSomeEnv.Size = new System.Drawing.Size(498, 252);
			this.tabPagePrintSomeEnv.TabIndex = 3;
			this.tabPagePrintSomeEnv.Text = "Печать черепицей";
			// 
			// btnOk
			// 
			this.btnOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnOk.Location = new System.Drawing.Point(264, 304);
			this.btnOk.Name = "btnOk";
			this.btnOk.Size = new System.Drawing.Size(75, 23);
			this.btnOk.TabIndex = 1;
			this.btnOk.Text = "ОК";
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnCancel.Location = new System.Drawing.Point(344, 304);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
			this.btnCancel.TabIndex = 2;
			this.btnCancel.Text = "Отмена";
			// 
			// btnApply
			// 
			this.btnApply.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnApply.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnApply.Location = new System.Drawing.Point(424, 304);
			this.btnApply.Name = "btnApply";
			this.btnApply.Size = new System.Drawing.Size(75, 23);
			this.btnApply.TabIndex = 3;
			this.btnApply.Text = "Применить";
			this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
			// 
			// ucCommons
			// 
			this.ucCommons.Dock = System.Windows.Forms.DockStyle.Fill;
			this.ucCommons.Location = new System.Drawing.Point(0, 0);
			this.ucCommons.Name = "ucCommons";
			this.ucCommons.PrintSomeEnv = false;
			this.ucCommons.Size = new System.Drawing.Size(498, 268);
			this.ucCommons.TabIndex = 1;
			// 
			// ucLogoPlacement
			// 
			this.ucLogoPlacement.Location = new System.Drawing.Point(0, 0);
			this.ucLogoPlacement.Name = "ucLogoPlacement";
			this.ucLogoPlacement.Size = new System.Drawing.Size(500, 216);
			this.ucLogoPlacement.TabIndex = 0;
			// 
			// ucEnvelopeText
			// 
			this.ucEnvelopeText.Dock = System.Windows.Forms.DockStyle.Fill;
			this.ucEnvelopeText.Location = new System.Drawing.Point(0, 0);
			this.ucEnvelopeText.Name = "ucEnvelopeText";
			this.ucEnvelopeText.Size = new System.Drawing.Size(498, 252);
			this.ucEnvelopeText.TabIndex = 0;
			// 
			// ucPrintSomeEnv
			// 
			this.ucPrintSomeEnv.Dock = System.Windows.Forms.DockStyle.Fill;
			this.ucPrintSomeEnv.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.ucPrintSomeEnv.Location = new System.Drawing.Point(3, 3);
			this.ucPrintSomeEnv.Name = "ucPrintSomeEnv";
			this.ucPrintSomeEnv.Size = new System.Drawing.Size(492, 246);
			this.ucPrintSomeEnv.TabIndex = 0;
			// 
			// FormSettings
			// 
			this.AcceptButton = this.btnOk;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 14);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(506, 336);
			this.Controls.Add(this.btnApply);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOk);
			this.Controls.Add(this.tabControl);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FormSettings";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Настройки печати конверта";
			this.Closing += new System.ComponentModel.CancelEventHandler(this.FormSettings_Closing);
			this.Load += new System.EventHandler(this.FormSettings_Load);
			this.tabControl.ResumeLayout(false);
			this.tabPageCommon.ResumeLayout(false);
			this.tabPageLogo.ResumeLayout(false);
			this.tabPageText.ResumeLayout(false);
			this.tabPagePrintSomeEnv.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		#region События и обработчики
		/// <summary>
		/// Only an OK close saves. Cancel does not undo what an earlier Apply already saved.
		/// </summary>
		private void FormSettings_Closing(object sender, CancelEventArgs e)
		{
			if(DialogResult == DialogResult.OK)
				DataSave();
		}

		/// <summary>
		/// A new envelope size can change which tabs apply, so the logo control is told and the
		/// tabs are rebuilt.
		/// </summary>
		private void ucCommons_ChangeEvent()
		{
			btnApply.Enabled = true;
			ucLogoPlacement.OnChangeEnvelopeSize();
			SetTabWizard();
		}

		private void ucLogoPlacement_ChangeEvent()
		{
			btnApply.Enabled = true;
		}

		private void ucWizard_ChangeEvent()
		{
			btnApply.Enabled = true;
		}

		private void ucPrintSomeEnv_ChangeEvent()
		{
			btnApply.Enabled = true;
		}

		public event ChangeHandler ChangeEvent = null;
		public delegate void ChangeHandler();
		/// <summary>
		/// Raised only from Apply, not when the form closes with OK.
		/// </summary>
		private void OnChange()
		{
			if(ChangeEvent != null)
				ChangeEvent();
		}

		private void btnApply_Click(object sender, System.EventArgs e)
		{
			DataSave();
			btnApply.Enabled = false;
			OnChange();
		}

		/// <summary>
		/// Requires an Owner. Example: an owner at Left 100 and Width 800 with a form 500 wide
		/// gives Left 100 + 800 - 40 - 500 = 360, which puts the form's right edge 40 px inside the
		/// owner's.
		/// </summary>
		private void FormSettings_Load(object sender, System.EventArgs e)
		{
			Top = Owner.Top + 20;
			Left = Owner.Left + Owner.Width - 40 - Width;
		}
		#endregion

		/// <summary>
		/// The tiled tab follows PrintSomeEnv. The Form 119 variants drop the logo tab and hide the
		/// logo checkbox. A custom blank drops the tab only when it is a notice. Other sizes show
		/// the logo tab only while checkDrawLogo is checked. A page that is added back goes to the
		/// end of the tab strip.
		/// </summary>
		private void SetTabWizard()
		{
			if (!ucCommons.PrintSomeEnv)
			{
				tabControl.TabPages.Remove(tabPagePrintSomeEnv);
			}
			else if (!tabControl.Controls.Contains(tabPagePrintSomeEnv))
			{
				tabControl.TabPages.Add(tabPagePrintSomeEnv);
			}

			switch(ucCommons.GetCurrentEnvelopeSize())
			{
				case EnvelopeSize.Form119:
                case EnvelopeSize.Form119_new:
                case EnvelopeSize.Form119_ua:
                case EnvelopeSize.Form119_Kamch:
				case EnvelopeSize.Form119_Irkutsk:
					{
						if(tabControl.Controls.Contains(tabPageLogo))
							tabControl.TabPages.Remove(tabPageLogo);
						ucCommons.checkShowFieldsArea.Visible = true;
						ucCommons.checkDrawLogo.Visible = false;
					}
					break;
				case EnvelopeSize.CustomBlank:
					ucCommons.checkShowFieldsArea.Visible = true;
					if(FormEnvelopeData.isNotify)
					{
						if(tabControl.Controls.Contains(tabPageLogo))
							tabControl.TabPages.Remove(tabPageLogo);
					}
					ucCommons.checkDrawLogo.Visible = !FormEnvelopeData.isNotify;
					break;
				default:
					if(!ucCommons.checkDrawLogo.Checked)
						tabControl.Controls.Remove(tabPageLogo);
					else if(!tabControl.Controls.Contains(tabPageLogo))
						tabControl.TabPages.Add(tabPageLogo);
					ucCommons.checkShowFieldsArea.Visible = false;
					ucCommons.checkDrawLogo.Visible = true;
					break;
			}
		}

		private void checkAddNumberToNote_CheckedChanged(object sender, System.EventArgs e)
		{
			btnApply.Enabled = true;
		}

		private void checkAddNoteToAddress_CheckedChanged(object sender, System.EventArgs e)
		{
			btnApply.Enabled = true;
		}
	}
}
