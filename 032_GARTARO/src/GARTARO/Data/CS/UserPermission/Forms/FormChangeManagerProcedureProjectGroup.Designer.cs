namespace GARTARO.Data.CS.UserPermission.Forms
{
    partial class FormChangeManagerProcedureProjectGroup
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormChangeManagerProcedureProjectGroup));
            this.pnlBottom = new System.Windows.Forms.Panel();
            this.btnAssignManagerProcedure = new System.Windows.Forms.Button();
            this.btnCloseForm = new System.Windows.Forms.Button();
            this.lblManProcTitleLabel = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.cbAvailableProjectGroups = new System.Windows.Forms.ComboBox();
            this.lblCurrentManProcTitle = new System.Windows.Forms.Label();
            this.lblCurrentProjectGroup = new System.Windows.Forms.Label();
            this.pnlBottom.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlBottom
            // 
            this.pnlBottom.Controls.Add(this.btnAssignManagerProcedure);
            this.pnlBottom.Controls.Add(this.btnCloseForm);
            this.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlBottom.Location = new System.Drawing.Point(0, 177);
            this.pnlBottom.Name = "pnlBottom";
            this.pnlBottom.Size = new System.Drawing.Size(474, 34);
            this.pnlBottom.TabIndex = 2;
            // 
            // btnAssignManagerProcedure
            // 
            this.btnAssignManagerProcedure.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.btnAssignManagerProcedure.Location = new System.Drawing.Point(298, 5);
            this.btnAssignManagerProcedure.Name = "btnAssignManagerProcedure";
            this.btnAssignManagerProcedure.Size = new System.Drawing.Size(88, 23);
            this.btnAssignManagerProcedure.TabIndex = 1;
            this.btnAssignManagerProcedure.Text = "Назначить";
            this.btnAssignManagerProcedure.UseVisualStyleBackColor = true;
            this.btnAssignManagerProcedure.Click += new System.EventHandler(this.btnAssignManagerProcedure_Click);
            // 
            // btnCloseForm
            // 
            this.btnCloseForm.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.btnCloseForm.Location = new System.Drawing.Point(392, 5);
            this.btnCloseForm.Name = "btnCloseForm";
            this.btnCloseForm.Size = new System.Drawing.Size(75, 23);
            this.btnCloseForm.TabIndex = 0;
            this.btnCloseForm.Text = "Закрыть";
            this.btnCloseForm.UseVisualStyleBackColor = true;
            this.btnCloseForm.Click += new System.EventHandler(this.btnCloseForm_Click);
            // 
            // lblManProcTitleLabel
            // 
            this.lblManProcTitleLabel.AutoSize = true;
            this.lblManProcTitleLabel.Location = new System.Drawing.Point(9, 9);
            this.lblManProcTitleLabel.Name = "lblManProcTitleLabel";
            this.lblManProcTitleLabel.Size = new System.Drawing.Size(125, 13);
            this.lblManProcTitleLabel.TabIndex = 3;
            this.lblManProcTitleLabel.Text = "Выбранная процедура:";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(9, 60);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(157, 13);
            this.label2.TabIndex = 4;
            this.label2.Text = "Включена в рабочую группу:";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(9, 108);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(369, 13);
            this.label3.TabIndex = 5;
            this.label3.Text = "Выберите рабочую группу, в которую желаете перевести процедуру:";
            // 
            // cbAvailableProjectGroups
            // 
            this.cbAvailableProjectGroups.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbAvailableProjectGroups.FormattingEnabled = true;
            this.cbAvailableProjectGroups.Location = new System.Drawing.Point(8, 127);
            this.cbAvailableProjectGroups.Name = "cbAvailableProjectGroups";
            this.cbAvailableProjectGroups.Size = new System.Drawing.Size(457, 21);
            this.cbAvailableProjectGroups.TabIndex = 6;
            // 
            // lblCurrentManProcTitle
            // 
            this.lblCurrentManProcTitle.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblCurrentManProcTitle.Location = new System.Drawing.Point(9, 24);
            this.lblCurrentManProcTitle.Name = "lblCurrentManProcTitle";
            this.lblCurrentManProcTitle.Size = new System.Drawing.Size(453, 31);
            this.lblCurrentManProcTitle.TabIndex = 7;
            this.lblCurrentManProcTitle.Text = "Наименование текущей процедуры";
            // 
            // lblCurrentProjectGroup
            // 
            this.lblCurrentProjectGroup.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblCurrentProjectGroup.Location = new System.Drawing.Point(9, 75);
            this.lblCurrentProjectGroup.Name = "lblCurrentProjectGroup";
            this.lblCurrentProjectGroup.Size = new System.Drawing.Size(453, 31);
            this.lblCurrentProjectGroup.TabIndex = 8;
            this.lblCurrentProjectGroup.Text = "Наименование текущей рабочей группы";
            // 
            // FormChangeManagerProcedureProjectGroup
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(474, 211);
            this.Controls.Add(this.lblCurrentProjectGroup);
            this.Controls.Add(this.lblCurrentManProcTitle);
            this.Controls.Add(this.cbAvailableProjectGroups);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.lblManProcTitleLabel);
            this.Controls.Add(this.pnlBottom);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormChangeManagerProcedureProjectGroup";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Перенос процедуры в рабочую группу";
            this.Load += new System.EventHandler(this.FormChangeManagerProcedureProjectGroup_Load);
            this.pnlBottom.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Panel pnlBottom;
        private System.Windows.Forms.Button btnAssignManagerProcedure;
        private System.Windows.Forms.Button btnCloseForm;
        private System.Windows.Forms.Label lblManProcTitleLabel;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.ComboBox cbAvailableProjectGroups;
        private System.Windows.Forms.Label lblCurrentManProcTitle;
        private System.Windows.Forms.Label lblCurrentProjectGroup;
    }
}
