namespace GARTARO.Data.CS.DebitorDebt.Forms
{
    partial class FormDebtSaleProps
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.panel1 = new System.Windows.Forms.Panel();
            this.iconQuestion = new System.Windows.Forms.PictureBox();
            this.cbShowInReport = new System.Windows.Forms.CheckBox();
            this.cbPaid = new System.Windows.Forms.CheckBox();
            this.cmbMethodImplementation = new System.Windows.Forms.ComboBox();
            this.lblMethodImplementation = new System.Windows.Forms.Label();
            this.lnkTransfer = new System.Windows.Forms.LinkLabel();
            this.lnkIncome = new System.Windows.Forms.LinkLabel();
            this.lblTransaction = new System.Windows.Forms.Label();
            this.txtNotes = new System.Windows.Forms.TextBox();
            this.label5 = new System.Windows.Forms.Label();
            this.txtSoldDocNum = new System.Windows.Forms.TextBox();
            this.label4 = new System.Windows.Forms.Label();
            this.datePicker1 = new OBVEVO.Common.DatePicker();
            this.mtbSoldDate = new System.Windows.Forms.MaskedTextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.txtSoldSum = new OBVEVO.Common.CurrencyTextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.chbIsSold = new System.Windows.Forms.CheckBox();
            this.btnGenerateDogovor = new System.Windows.Forms.Button();
            this.panel2 = new System.Windows.Forms.Panel();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnOk = new System.Windows.Forms.Button();
            this.toolTip = new System.Windows.Forms.ToolTip(this.components);
            this.panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iconQuestion)).BeginInit();
            this.panel2.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.iconQuestion);
            this.panel1.Controls.Add(this.cbShowInReport);
            this.panel1.Controls.Add(this.cbPaid);
            this.panel1.Controls.Add(this.cmbMethodImplementation);
            this.panel1.Controls.Add(this.lblMethodImplementation);
            this.panel1.Controls.Add(this.lnkTransfer);
            this.panel1.Controls.Add(this.lnkIncome);
            this.panel1.Controls.Add(this.lblTransaction);
            this.panel1.Controls.Add(this.txtNotes);
            this.panel1.Controls.Add(this.label5);
            this.panel1.Controls.Add(this.txtSoldDocNum);
            this.panel1.Controls.Add(this.label4);
            this.panel1.Controls.Add(this.datePicker1);
            this.panel1.Controls.Add(this.mtbSoldDate);
            this.panel1.Controls.Add(this.label3);
            this.panel1.Controls.Add(this.label2);
            this.panel1.Controls.Add(this.txtSoldSum);
            this.panel1.Controls.Add(this.label1);
            this.panel1.Controls.Add(this.chbIsSold);
            this.panel1.Controls.Add(this.btnGenerateDogovor);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(442, 371);
            this.panel1.TabIndex = 0;
            // 
            // iconQuestion
            // 
            this.iconQuestion.Location = new System.Drawing.Point(267, 317);
            this.iconQuestion.Name = "iconQuestion";
            this.iconQuestion.Size = new System.Drawing.Size(16, 16);
            this.iconQuestion.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.iconQuestion.TabIndex = 19;
            this.iconQuestion.TabStop = false;
            // 
            // cbShowInReport
            // 
            this.cbShowInReport.AutoSize = true;
            this.cbShowInReport.Location = new System.Drawing.Point(13, 318);
            this.cbShowInReport.Name = "cbShowInReport";
            this.cbShowInReport.Size = new System.Drawing.Size(248, 17);
            this.cbShowInReport.TabIndex = 18;
            this.cbShowInReport.Text = "Показывать текст примечания в отчете АУ";
            this.cbShowInReport.UseVisualStyleBackColor = true;
            // 
            // cbPaid
            // 
            this.cbPaid.AutoSize = true;
            this.cbPaid.Location = new System.Drawing.Point(123, 121);
            this.cbPaid.Name = "cbPaid";
            this.cbPaid.Size = new System.Drawing.Size(76, 17);
            this.cbPaid.TabIndex = 17;
            this.cbPaid.Text = "Оплачено";
            this.cbPaid.UseVisualStyleBackColor = true;
            this.cbPaid.Visible = false;
            // 
            // cmbMethodImplementation
            // 
            this.cmbMethodImplementation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbMethodImplementation.FormattingEnabled = true;
            this.cmbMethodImplementation.Location = new System.Drawing.Point(123, 67);
            this.cmbMethodImplementation.Name = "cmbMethodImplementation";
            this.cmbMethodImplementation.Size = new System.Drawing.Size(307, 21);
            this.cmbMethodImplementation.TabIndex = 16;
            this.cmbMethodImplementation.Visible = false;
            // 
            // lblMethodImplementation
            // 
            this.lblMethodImplementation.AutoSize = true;
            this.lblMethodImplementation.Location = new System.Drawing.Point(8, 71);
            this.lblMethodImplementation.Name = "lblMethodImplementation";
            this.lblMethodImplementation.Size = new System.Drawing.Size(109, 13);
            this.lblMethodImplementation.TabIndex = 15;
            this.lblMethodImplementation.Text = "Способ реализации:";
            this.lblMethodImplementation.Visible = false;
            // 
            // lnkTransfer
            // 
            this.lnkTransfer.AutoSize = true;
            this.lnkTransfer.Location = new System.Drawing.Point(275, 149);
            this.lnkTransfer.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.lnkTransfer.Name = "lnkTransfer";
            this.lnkTransfer.Size = new System.Drawing.Size(94, 13);
            this.lnkTransfer.TabIndex = 14;
            this.lnkTransfer.TabStop = true;
            this.lnkTransfer.Text = "Перенос задатка";
            this.lnkTransfer.Visible = false;
            this.lnkTransfer.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkTransfer_LinkClicked);
            // 
            // lnkIncome
            // 
            this.lnkIncome.AutoSize = true;
            this.lnkIncome.Location = new System.Drawing.Point(275, 122);
            this.lnkIncome.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.lnkIncome.Name = "lnkIncome";
            this.lnkIncome.Size = new System.Drawing.Size(40, 13);
            this.lnkIncome.TabIndex = 13;
            this.lnkIncome.TabStop = true;
            this.lnkIncome.Text = "Доход";
            this.lnkIncome.Visible = false;
            this.lnkIncome.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkIncome_LinkClicked);
            // 
            // lblTransaction
            // 
            this.lblTransaction.AutoSize = true;
            this.lblTransaction.Location = new System.Drawing.Point(275, 97);
            this.lblTransaction.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.lblTransaction.Name = "lblTransaction";
            this.lblTransaction.Size = new System.Drawing.Size(104, 13);
            this.lblTransaction.TabIndex = 12;
            this.lblTransaction.Text = "Связанные записи:";
            this.lblTransaction.Visible = false;
            // 
            // txtNotes
            // 
            this.txtNotes.Location = new System.Drawing.Point(13, 221);
            this.txtNotes.Multiline = true;
            this.txtNotes.Name = "txtNotes";
            this.txtNotes.Size = new System.Drawing.Size(417, 90);
            this.txtNotes.TabIndex = 11;
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new System.Drawing.Point(13, 205);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(72, 13);
            this.label5.TabIndex = 10;
            this.label5.Text = "Примечание:";
            // 
            // txtSoldDocNum
            // 
            this.txtSoldDocNum.Location = new System.Drawing.Point(123, 171);
            this.txtSoldDocNum.Name = "txtSoldDocNum";
            this.txtSoldDocNum.Size = new System.Drawing.Size(96, 21);
            this.txtSoldDocNum.TabIndex = 9;
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(27, 174);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(93, 13);
            this.label4.TabIndex = 8;
            this.label4.Text = "Номер договора:";
            // 
            // datePicker1
            // 
            this.datePicker1.DateFormat = OBVEVO.Common.Util.DateFormat.DDMMYYYY;
            this.datePicker1.Location = new System.Drawing.Point(224, 146);
            this.datePicker1.Name = "datePicker1";
            this.datePicker1.Size = new System.Drawing.Size(16, 16);
            this.datePicker1.TabIndex = 7;
            // 
            // mtbSoldDate
            // 
            this.mtbSoldDate.Location = new System.Drawing.Point(123, 144);
            this.mtbSoldDate.Mask = "00/00/0000";
            this.mtbSoldDate.Name = "mtbSoldDate";
            this.mtbSoldDate.Size = new System.Drawing.Size(96, 21);
            this.mtbSoldDate.TabIndex = 6;
            this.mtbSoldDate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.mtbSoldDate.Click += new System.EventHandler(this.date_Entered);
            this.mtbSoldDate.Enter += new System.EventHandler(this.date_Entered);
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(32, 147);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(88, 13);
            this.label3.TabIndex = 5;
            this.label3.Text = "Дата договора:";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(225, 97);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(29, 13);
            this.label2.TabIndex = 4;
            this.label2.Text = "руб.";
            // 
            // txtSoldSum
            // 
            this.txtSoldSum.Location = new System.Drawing.Point(123, 94);
            this.txtSoldSum.Name = "txtSoldSum";
            this.txtSoldSum.Size = new System.Drawing.Size(96, 21);
            this.txtSoldSum.TabIndex = 3;
            this.txtSoldSum.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(35, 97);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(85, 13);
            this.label1.TabIndex = 2;
            this.label1.Text = "Цена продажи:";
            // 
            // chbIsSold
            // 
            this.chbIsSold.AutoSize = true;
            this.chbIsSold.Location = new System.Drawing.Point(8, 39);
            this.chbIsSold.Name = "chbIsSold";
            this.chbIsSold.Size = new System.Drawing.Size(221, 17);
            this.chbIsSold.TabIndex = 1;
            this.chbIsSold.Text = "Дебиторская задолженность продана";
            this.chbIsSold.UseVisualStyleBackColor = true;
            this.chbIsSold.CheckedChanged += new System.EventHandler(this.chbIsSold_CheckedChanged);
            // 
            // btnGenerateDogovor
            // 
            this.btnGenerateDogovor.Location = new System.Drawing.Point(8, 10);
            this.btnGenerateDogovor.Name = "btnGenerateDogovor";
            this.btnGenerateDogovor.Size = new System.Drawing.Size(421, 24);
            this.btnGenerateDogovor.TabIndex = 0;
            this.btnGenerateDogovor.Text = "Сформировать договор уступки права требования";
            this.btnGenerateDogovor.UseVisualStyleBackColor = true;
            this.btnGenerateDogovor.Click += new System.EventHandler(this.btnGenerateDogovor_Click);
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.btnCancel);
            this.panel2.Controls.Add(this.btnOk);
            this.panel2.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel2.Location = new System.Drawing.Point(0, 337);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(442, 34);
            this.panel2.TabIndex = 1;
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(354, 6);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 24);
            this.btnCancel.TabIndex = 1;
            this.btnCancel.Text = "Отмена";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // btnOk
            // 
            this.btnOk.Location = new System.Drawing.Point(273, 5);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(75, 24);
            this.btnOk.TabIndex = 0;
            this.btnOk.Text = "ОК";
            this.btnOk.UseVisualStyleBackColor = true;
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // FormDebtSaleProps
            // 
            this.AcceptButton = this.btnOk;
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(442, 371);
            this.Controls.Add(this.panel2);
            this.Controls.Add(this.panel1);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormDebtSaleProps";
            this.ShowIcon = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Продажа";
            this.Load += new System.EventHandler(this.FormDebtSaleProps_Load);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iconQuestion)).EndInit();
            this.panel2.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.CheckBox chbIsSold;
        private System.Windows.Forms.Button btnGenerateDogovor;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnOk;
        private System.Windows.Forms.TextBox txtSoldDocNum;
        private System.Windows.Forms.Label label4;
        private OBVEVO.Common.DatePicker datePicker1;
        private System.Windows.Forms.MaskedTextBox mtbSoldDate;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label2;
        private OBVEVO.Common.CurrencyTextBox txtSoldSum;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox txtNotes;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.LinkLabel lnkTransfer;
        private System.Windows.Forms.LinkLabel lnkIncome;
        private System.Windows.Forms.Label lblTransaction;
        private System.Windows.Forms.CheckBox cbPaid;
        private System.Windows.Forms.ComboBox cmbMethodImplementation;
        private System.Windows.Forms.Label lblMethodImplementation;
        private System.Windows.Forms.CheckBox cbShowInReport;
        private System.Windows.Forms.PictureBox iconQuestion;
        private System.Windows.Forms.ToolTip toolTip;
    }
}
