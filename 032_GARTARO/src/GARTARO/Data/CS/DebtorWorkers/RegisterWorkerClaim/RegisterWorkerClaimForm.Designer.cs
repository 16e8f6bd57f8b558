namespace GARTARO.Data.CS.DebtorWorkers.RegisterWorkerClaim
{
    partial class RegisterWorkerClaimForm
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
            this.rbCurrentClaim = new System.Windows.Forms.RadioButton();
            this.rbRegistryClaim = new System.Windows.Forms.RadioButton();
            this.btnContinue = new System.Windows.Forms.Button();
            this.labelChooseVariant = new System.Windows.Forms.Label();
            this.cmbCurrentClaimQueue = new System.Windows.Forms.ComboBox();
            this.cmbRegistryClaimQueue = new System.Windows.Forms.ComboBox();
            this.btnCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // rbCurrentClaim
            // 
            this.rbCurrentClaim.AutoSize = true;
            this.rbCurrentClaim.Location = new System.Drawing.Point(30, 38);
            this.rbCurrentClaim.Name = "rbCurrentClaim";
            this.rbCurrentClaim.Size = new System.Drawing.Size(132, 17);
            this.rbCurrentClaim.TabIndex = 0;
            this.rbCurrentClaim.Text = "Текущее требование";
            this.rbCurrentClaim.UseVisualStyleBackColor = true;
            // 
            // rbRegistryClaim
            // 
            this.rbRegistryClaim.AutoSize = true;
            this.rbRegistryClaim.Checked = true;
            this.rbRegistryClaim.Location = new System.Drawing.Point(30, 61);
            this.rbRegistryClaim.Name = "rbRegistryClaim";
            this.rbRegistryClaim.Size = new System.Drawing.Size(192, 17);
            this.rbRegistryClaim.TabIndex = 1;
            this.rbRegistryClaim.TabStop = true;
            this.rbRegistryClaim.Text = "Требование реестра кредиторов";
            this.rbRegistryClaim.UseVisualStyleBackColor = true;
            // 
            // btnContinue
            // 
            this.btnContinue.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnContinue.Location = new System.Drawing.Point(228, 106);
            this.btnContinue.Name = "btnContinue";
            this.btnContinue.Size = new System.Drawing.Size(116, 23);
            this.btnContinue.TabIndex = 2;
            this.btnContinue.Text = "Продолжить";
            this.btnContinue.UseVisualStyleBackColor = true;
            // 
            // labelChooseVariant
            // 
            this.labelChooseVariant.AutoSize = true;
            this.labelChooseVariant.Location = new System.Drawing.Point(12, 13);
            this.labelChooseVariant.Name = "labelChooseVariant";
            this.labelChooseVariant.Size = new System.Drawing.Size(104, 13);
            this.labelChooseVariant.TabIndex = 3;
            this.labelChooseVariant.Text = "Выберите вариант:";
            // 
            // cmbCurrentClaimQueue
            // 
            this.cmbCurrentClaimQueue.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbCurrentClaimQueue.FormattingEnabled = true;
            this.cmbCurrentClaimQueue.Location = new System.Drawing.Point(168, 37);
            this.cmbCurrentClaimQueue.Name = "cmbCurrentClaimQueue";
            this.cmbCurrentClaimQueue.Size = new System.Drawing.Size(297, 21);
            this.cmbCurrentClaimQueue.TabIndex = 4;
            // 
            // cmbRegistryClaimQueue
            // 
            this.cmbRegistryClaimQueue.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbRegistryClaimQueue.FormattingEnabled = true;
            this.cmbRegistryClaimQueue.Location = new System.Drawing.Point(228, 61);
            this.cmbRegistryClaimQueue.Name = "cmbRegistryClaimQueue";
            this.cmbRegistryClaimQueue.Size = new System.Drawing.Size(237, 21);
            this.cmbRegistryClaimQueue.TabIndex = 5;
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(349, 106);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(116, 23);
            this.btnCancel.TabIndex = 6;
            this.btnCancel.Text = "Отмена";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // RegisterWorkerClaimForm
            // 
            this.AcceptButton = this.btnContinue;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(477, 141);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.cmbRegistryClaimQueue);
            this.Controls.Add(this.cmbCurrentClaimQueue);
            this.Controls.Add(this.labelChooseVariant);
            this.Controls.Add(this.btnContinue);
            this.Controls.Add(this.rbRegistryClaim);
            this.Controls.Add(this.rbCurrentClaim);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "RegisterWorkerClaimForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Регистрация требования";
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.RadioButton rbCurrentClaim;
        private System.Windows.Forms.RadioButton rbRegistryClaim;
        private System.Windows.Forms.Button btnContinue;
        private System.Windows.Forms.Label labelChooseVariant;
        private System.Windows.Forms.ComboBox cmbCurrentClaimQueue;
        private System.Windows.Forms.ComboBox cmbRegistryClaimQueue;
        private System.Windows.Forms.Button btnCancel;
    }
}
