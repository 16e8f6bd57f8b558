namespace GARTARO.Data.CS.DebitorDebt.Forms
{
	partial class FormDebtorBankruptcyProps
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
			this.components = new System.ComponentModel.Container();
			this.panel1 = new System.Windows.Forms.Panel();
			this.datePicker1 = new OBVEVO.Common.DatePicker();
			this.txtNotes = new System.Windows.Forms.TextBox();
			this.label2 = new System.Windows.Forms.Label();
			this.mtbIncludeInRegistrySendDate = new System.Windows.Forms.MaskedTextBox();
			this.chbIsIncludeInRegistrySend = new System.Windows.Forms.CheckBox();
			this.btnGeneratePetitionIncludeInRegistry = new System.Windows.Forms.Button();
			this.btnGenerateBankruptcyPetition = new System.Windows.Forms.Button();
			this.btnOpenCaseOnKadArbitr = new System.Windows.Forms.Button();
			this.txtCaseNumber = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.rbBankruptStatusFO = new System.Windows.Forms.RadioButton();
			this.rbBankruptStatusKP = new System.Windows.Forms.RadioButton();
			this.rbBankruptStatusVU = new System.Windows.Forms.RadioButton();
			this.rbBankruptStatusN = new System.Windows.Forms.RadioButton();
			this.btnFindToEFRSB = new System.Windows.Forms.Button();
			this.rbBankruptStatus = new System.Windows.Forms.RadioButton();
			this.panel2 = new System.Windows.Forms.Panel();
			this.btnCancel = new System.Windows.Forms.Button();
			this.btnOk = new System.Windows.Forms.Button();
			this.cbShowInReport = new System.Windows.Forms.CheckBox();
			this.iconQuestion = new System.Windows.Forms.PictureBox();
			this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.panel1.SuspendLayout();
			this.panel2.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.iconQuestion)).BeginInit();
			this.SuspendLayout();

			this.panel1.Controls.Add(this.datePicker1);
			this.panel1.Controls.Add(this.txtNotes);
			this.panel1.Controls.Add(this.label2);
			this.panel1.Controls.Add(this.mtbIncludeInRegistrySendDate);
			this.panel1.Controls.Add(this.chbIsIncludeInRegistrySend);
			this.panel1.Controls.Add(this.btnGeneratePetitionIncludeInRegistry);
			this.panel1.Controls.Add(this.btnGenerateBankruptcyPetition);
			this.panel1.Controls.Add(this.btnOpenCaseOnKadArbitr);
			this.panel1.Controls.Add(this.txtCaseNumber);
			this.panel1.Controls.Add(this.label1);
			this.panel1.Controls.Add(this.rbBankruptStatusFO);
			this.panel1.Controls.Add(this.rbBankruptStatusKP);
			this.panel1.Controls.Add(this.rbBankruptStatusVU);
			this.panel1.Controls.Add(this.rbBankruptStatusN);
			this.panel1.Controls.Add(this.btnFindToEFRSB);
			this.panel1.Controls.Add(this.rbBankruptStatus);
			this.panel1.Location = new System.Drawing.Point(0, 0);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(482, 323);
			this.panel1.TabIndex = 0;

			this.datePicker1.DateFormat = default(OBVEVO.Common.Util.DateFormat);
			this.datePicker1.Location = new System.Drawing.Point(453, 184);
			this.datePicker1.Name = "datePicker1";
			this.datePicker1.Size = new System.Drawing.Size(16, 16);
			this.datePicker1.TabIndex = 16;

			this.txtNotes.Location = new System.Drawing.Point(9, 223);
			this.txtNotes.Multiline = true;
			this.txtNotes.Name = "txtNotes";
			this.txtNotes.Size = new System.Drawing.Size(464, 93);
			this.txtNotes.TabIndex = 15;

			this.label2.AutoSize = true;
			this.label2.Location = new System.Drawing.Point(9, 204);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(72, 13);
			this.label2.TabIndex = 14;
			this.label2.Text = "Примечание:";

			this.mtbIncludeInRegistrySendDate.Location = new System.Drawing.Point(354, 182);
			this.mtbIncludeInRegistrySendDate.Mask = "00/00/0000";
			this.mtbIncludeInRegistrySendDate.Name = "mtbIncludeInRegistrySendDate";
			this.mtbIncludeInRegistrySendDate.Size = new System.Drawing.Size(96, 21);
			this.mtbIncludeInRegistrySendDate.TabIndex = 12;
			this.mtbIncludeInRegistrySendDate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.mtbIncludeInRegistrySendDate.Click += new System.EventHandler(this.MaskedTextBox_SetFirstPosition);
			this.mtbIncludeInRegistrySendDate.Enter += new System.EventHandler(this.MaskedTextBox_SetFirstPosition);

			this.chbIsIncludeInRegistrySend.AutoSize = true;
			this.chbIsIncludeInRegistrySend.Enabled = false;
			this.chbIsIncludeInRegistrySend.Location = new System.Drawing.Point(9, 184);
			this.chbIsIncludeInRegistrySend.Name = "chbIsIncludeInRegistrySend";
			this.chbIsIncludeInRegistrySend.Size = new System.Drawing.Size(322, 17);
			this.chbIsIncludeInRegistrySend.TabIndex = 11;
			this.chbIsIncludeInRegistrySend.Text = "Заявление о включении в реестр требований направлено";
			this.chbIsIncludeInRegistrySend.UseVisualStyleBackColor = true;
			this.chbIsIncludeInRegistrySend.CheckedChanged += new System.EventHandler(this.chbIsIncludeInRegistrySend_CheckedChanged);

			this.btnGeneratePetitionIncludeInRegistry.Enabled = false;
			this.btnGeneratePetitionIncludeInRegistry.Location = new System.Drawing.Point(9, 151);
			this.btnGeneratePetitionIncludeInRegistry.Name = "btnGeneratePetitionIncludeInRegistry";
			this.btnGeneratePetitionIncludeInRegistry.Size = new System.Drawing.Size(464, 23);
			this.btnGeneratePetitionIncludeInRegistry.TabIndex = 10;
			this.btnGeneratePetitionIncludeInRegistry.Text = "Сформировать заявление о включении в реестр требований ";
			this.btnGeneratePetitionIncludeInRegistry.UseVisualStyleBackColor = true;
			this.btnGeneratePetitionIncludeInRegistry.Click += new System.EventHandler(this.btnGeneratePetitionIncludeInRegistry_Click);

			this.btnGenerateBankruptcyPetition.Location = new System.Drawing.Point(9, 122);
			this.btnGenerateBankruptcyPetition.Name = "btnGenerateBankruptcyPetition";
			this.btnGenerateBankruptcyPetition.Size = new System.Drawing.Size(464, 23);
			this.btnGenerateBankruptcyPetition.TabIndex = 9;
			this.btnGenerateBankruptcyPetition.Text = "Сформировать заявление о признании банкротом";
			this.btnGenerateBankruptcyPetition.UseVisualStyleBackColor = true;
			this.btnGenerateBankruptcyPetition.Click += new System.EventHandler(this.btnGenerateBankruptcyPetition_Click);

			this.btnOpenCaseOnKadArbitr.Enabled = false;
			this.btnOpenCaseOnKadArbitr.Location = new System.Drawing.Point(222, 93);
			this.btnOpenCaseOnKadArbitr.Name = "btnOpenCaseOnKadArbitr";
			this.btnOpenCaseOnKadArbitr.Size = new System.Drawing.Size(162, 23);
			this.btnOpenCaseOnKadArbitr.TabIndex = 8;
			this.btnOpenCaseOnKadArbitr.Text = "Открыть дело на КадАрбитр";
			this.btnOpenCaseOnKadArbitr.UseVisualStyleBackColor = true;
			this.btnOpenCaseOnKadArbitr.Click += new System.EventHandler(this.btnOpenCaseOnKadArbitr_Click);

			this.txtCaseNumber.Location = new System.Drawing.Point(89, 94);
			this.txtCaseNumber.Name = "txtCaseNumber";
			this.txtCaseNumber.Size = new System.Drawing.Size(128, 21);
			this.txtCaseNumber.TabIndex = 7;
			this.txtCaseNumber.TextChanged += new System.EventHandler(this.txtCaseNumber_TextChanged);

			this.label1.AutoSize = true;
			this.label1.Location = new System.Drawing.Point(16, 97);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(70, 13);
			this.label1.TabIndex = 6;
			this.label1.Text = "Номер дела:";

			this.rbBankruptStatusFO.AutoSize = true;
			this.rbBankruptStatusFO.Location = new System.Drawing.Point(222, 60);
			this.rbBankruptStatusFO.Name = "rbBankruptStatusFO";
			this.rbBankruptStatusFO.Size = new System.Drawing.Size(161, 17);
			this.rbBankruptStatusFO.TabIndex = 5;
			this.rbBankruptStatusFO.TabStop = true;
			this.rbBankruptStatusFO.Text = "Финансовое оздоровление";
			this.rbBankruptStatusFO.UseVisualStyleBackColor = true;
			this.rbBankruptStatusFO.CheckedChanged += new System.EventHandler(this.rbBankruptStatus_CheckedChanged);

			this.rbBankruptStatusKP.AutoSize = true;
			this.rbBankruptStatusKP.Location = new System.Drawing.Point(13, 60);
			this.rbBankruptStatusKP.Name = "rbBankruptStatusKP";
			this.rbBankruptStatusKP.Size = new System.Drawing.Size(162, 17);
			this.rbBankruptStatusKP.TabIndex = 4;
			this.rbBankruptStatusKP.TabStop = true;
			this.rbBankruptStatusKP.Text = "Конкурсное  производство";
			this.rbBankruptStatusKP.UseVisualStyleBackColor = true;
			this.rbBankruptStatusKP.CheckedChanged += new System.EventHandler(this.rbBankruptStatus_CheckedChanged);

			this.rbBankruptStatusVU.AutoSize = true;
			this.rbBankruptStatusVU.Location = new System.Drawing.Point(222, 37);
			this.rbBankruptStatusVU.Name = "rbBankruptStatusVU";
			this.rbBankruptStatusVU.Size = new System.Drawing.Size(132, 17);
			this.rbBankruptStatusVU.TabIndex = 3;
			this.rbBankruptStatusVU.TabStop = true;
			this.rbBankruptStatusVU.Text = "Внешнее управление";
			this.rbBankruptStatusVU.UseVisualStyleBackColor = true;
			this.rbBankruptStatusVU.CheckedChanged += new System.EventHandler(this.rbBankruptStatus_CheckedChanged);

			this.rbBankruptStatusN.AutoSize = true;
			this.rbBankruptStatusN.Location = new System.Drawing.Point(13, 37);
			this.rbBankruptStatusN.Name = "rbBankruptStatusN";
			this.rbBankruptStatusN.Size = new System.Drawing.Size(90, 17);
			this.rbBankruptStatusN.TabIndex = 2;
			this.rbBankruptStatusN.TabStop = true;
			this.rbBankruptStatusN.Text = "Наблюдение";
			this.rbBankruptStatusN.UseVisualStyleBackColor = true;
			this.rbBankruptStatusN.CheckedChanged += new System.EventHandler(this.rbBankruptStatus_CheckedChanged);

			this.btnFindToEFRSB.Location = new System.Drawing.Point(222, 8);
			this.btnFindToEFRSB.Name = "btnFindToEFRSB";
			this.btnFindToEFRSB.Size = new System.Drawing.Size(162, 23);
			this.btnFindToEFRSB.TabIndex = 1;
			this.btnFindToEFRSB.Text = "Искать на ЕФРСБ";
			this.btnFindToEFRSB.UseVisualStyleBackColor = true;
			this.btnFindToEFRSB.Click += new System.EventHandler(this.btnFindToEFRSB_Click);

			this.rbBankruptStatus.AutoSize = true;
			this.rbBankruptStatus.Checked = true;
			this.rbBankruptStatus.Location = new System.Drawing.Point(13, 13);
			this.rbBankruptStatus.Name = "rbBankruptStatus";
			this.rbBankruptStatus.Size = new System.Drawing.Size(152, 17);
			this.rbBankruptStatus.TabIndex = 0;
			this.rbBankruptStatus.TabStop = true;
			this.rbBankruptStatus.Text = "Дебитор не банкротится";
			this.rbBankruptStatus.UseVisualStyleBackColor = true;
			this.rbBankruptStatus.CheckedChanged += new System.EventHandler(this.rbBankruptStatus_CheckedChanged);

			this.panel2.Controls.Add(this.btnCancel);
			this.panel2.Controls.Add(this.btnOk);
			this.panel2.Location = new System.Drawing.Point(0, 346);
			this.panel2.Name = "panel2";
			this.panel2.Size = new System.Drawing.Size(482, 39);
			this.panel2.TabIndex = 1;

			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(394, 9);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
			this.btnCancel.TabIndex = 1;
			this.btnCancel.Text = "Отмена";
			this.btnCancel.UseVisualStyleBackColor = true;

			this.btnOk.Location = new System.Drawing.Point(309, 9);
			this.btnOk.Name = "btnOk";
			this.btnOk.Size = new System.Drawing.Size(75, 23);
			this.btnOk.TabIndex = 0;
			this.btnOk.Text = "ОК";
			this.btnOk.UseVisualStyleBackColor = true;
			this.btnOk.Click += new System.EventHandler(this.btnOk_Click);

			this.cbShowInReport.AutoSize = true;
			this.cbShowInReport.Location = new System.Drawing.Point(9, 324);
			this.cbShowInReport.Name = "cbShowInReport";
			this.cbShowInReport.Size = new System.Drawing.Size(248, 17);
			this.cbShowInReport.TabIndex = 2;
			this.cbShowInReport.Text = "Показывать текст примечания в отчете АУ";
			this.cbShowInReport.UseVisualStyleBackColor = true;

			this.iconQuestion.Location = new System.Drawing.Point(263, 323);
			this.iconQuestion.Name = "iconQuestion";
			this.iconQuestion.Size = new System.Drawing.Size(16, 16);
			this.iconQuestion.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.iconQuestion.TabIndex = 3;
			this.iconQuestion.TabStop = false;

			this.AcceptButton = this.btnOk;
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(481, 385);
			this.Controls.Add(this.iconQuestion);
			this.Controls.Add(this.cbShowInReport);
			this.Controls.Add(this.panel2);
			this.Controls.Add(this.panel1);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FormDebtorBankruptcyProps";
			this.ShowIcon = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Банкротство дебитора";
			this.Load += new System.EventHandler(this.FormDebtorBankruptcyProps_Load);
			this.panel1.ResumeLayout(false);
			this.panel1.PerformLayout();
			this.panel2.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.iconQuestion)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}

		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.TextBox txtNotes;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.MaskedTextBox mtbIncludeInRegistrySendDate;
		private System.Windows.Forms.CheckBox chbIsIncludeInRegistrySend;
		private System.Windows.Forms.Button btnGeneratePetitionIncludeInRegistry;
		private System.Windows.Forms.Button btnGenerateBankruptcyPetition;
		private System.Windows.Forms.Button btnOpenCaseOnKadArbitr;
		private System.Windows.Forms.TextBox txtCaseNumber;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.RadioButton rbBankruptStatusFO;
		private System.Windows.Forms.RadioButton rbBankruptStatusKP;
		private System.Windows.Forms.RadioButton rbBankruptStatusVU;
		private System.Windows.Forms.RadioButton rbBankruptStatusN;
		private System.Windows.Forms.Button btnFindToEFRSB;
		private System.Windows.Forms.RadioButton rbBankruptStatus;
		private System.Windows.Forms.Panel panel2;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Button btnOk;
		private OBVEVO.Common.DatePicker datePicker1;
		private System.Windows.Forms.CheckBox cbShowInReport;
		private System.Windows.Forms.PictureBox iconQuestion;
		private System.Windows.Forms.ToolTip toolTip1;
	}
}
