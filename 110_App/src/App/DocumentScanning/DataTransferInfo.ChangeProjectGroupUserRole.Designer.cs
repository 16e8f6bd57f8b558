namespace App.DocumentScanning {
    partial class RoleAssignmentForm {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Label labelProjectGroupCaption;
        private System.Windows.Forms.Label labelUserCaption;
        private System.Windows.Forms.Label labelUserValue;
        private System.Windows.Forms.Label labelProjectGroupValue;
        private System.Windows.Forms.Label labelProjectGroup;
        private System.Windows.Forms.ComboBox comboBoxRoles;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Label labelStatus;
        internal System.Windows.Forms.TextBox groupDescription;
        private System.Windows.Forms.Label labelActiveRole;
        private System.Windows.Forms.Label label3;

        protected override void Dispose(bool disposing) {
            if (disposing && (this.components != null)) {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }

        private void InitializeComponent() {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(global::App.DocumentScanning.RoleAssignmentForm));
            this.labelProjectGroupCaption = new System.Windows.Forms.Label();
            this.labelUserCaption = new System.Windows.Forms.Label();
            this.labelUserValue = new System.Windows.Forms.Label();
            this.labelProjectGroupValue = new System.Windows.Forms.Label();
            this.labelProjectGroup = new System.Windows.Forms.Label();
            this.comboBoxRoles = new System.Windows.Forms.ComboBox();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.labelStatus = new System.Windows.Forms.Label();
            this.groupDescription = new System.Windows.Forms.TextBox();
            this.labelActiveRole = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // labelProjectGroupCaption
            // 
            this.labelProjectGroupCaption.AutoSize = true;
            this.labelProjectGroupCaption.Location = new System.Drawing.Point(12, 9);
            this.labelProjectGroupCaption.Name = global::App.Resources.StringTable.ProjectGroupCaptionLabelName();
            this.labelProjectGroupCaption.Size = new System.Drawing.Size(91, 13);
            this.labelProjectGroupCaption.TabIndex = 0;
            this.labelProjectGroupCaption.Text = global::App.Resources.StringTable.ProjectGroupCaptionText();
            // 
            // labelUserCaption
            // 
            this.labelUserCaption.AutoSize = true;
            this.labelUserCaption.Location = new System.Drawing.Point(12, 32);
            this.labelUserCaption.Name = global::App.Resources.StringTable.CachedString938();
            this.labelUserCaption.Size = new System.Drawing.Size(83, 13);
            this.labelUserCaption.TabIndex = 1;
            this.labelUserCaption.Text = global::App.Resources.StringTable.UserCaptionText();
            // 
            // labelUserValue
            // 
            this.labelUserValue.AutoSize = true;
            this.labelUserValue.Font = new System.Drawing.Font(global::App.Resources.StringTable.DefaultFontFamily(), 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.labelUserValue.Location = new System.Drawing.Point(163, 32);
            this.labelUserValue.Name = global::App.Resources.StringTable.UserValueLabelName();
            this.labelUserValue.Size = new System.Drawing.Size(75, 13);
            this.labelUserValue.TabIndex = 2;
            this.labelUserValue.Text = global::App.Resources.StringTable.ValueLabelText();
            // 
            // labelProjectGroupValue
            // 
            this.labelProjectGroupValue.AutoSize = true;
            this.labelProjectGroupValue.Font = new System.Drawing.Font(global::App.Resources.StringTable.DefaultFontFamily(), 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.labelProjectGroupValue.Location = new System.Drawing.Point(163, 9);
            this.labelProjectGroupValue.Name = global::App.Resources.StringTable.ProjectGroupValueLabelName();
            this.labelProjectGroupValue.Size = new System.Drawing.Size(75, 13);
            this.labelProjectGroupValue.TabIndex = 3;
            this.labelProjectGroupValue.Text = global::App.Resources.StringTable.ValueLabelText();
            // 
            // labelProjectGroup
            // 
            this.labelProjectGroup.AutoSize = true;
            this.labelProjectGroup.Location = new System.Drawing.Point(12, 84);
            this.labelProjectGroup.Name = global::App.Resources.StringTable.ProjectGroupLabelName();
            this.labelProjectGroup.Size = new System.Drawing.Size(134, 13);
            this.labelProjectGroup.TabIndex = 4;
            this.labelProjectGroup.Text = global::App.Resources.StringTable.ProjectGroupLabelText();
            // 
            // comboBoxRoles
            // 
            this.comboBoxRoles.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | (System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right))));
            this.comboBoxRoles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxRoles.FormattingEnabled = true;
            this.comboBoxRoles.Location = new System.Drawing.Point(166, 81);
            this.comboBoxRoles.Name = global::App.Resources.StringTable.RolesComboBoxName();
            this.comboBoxRoles.Size = new System.Drawing.Size(324, 21);
            this.comboBoxRoles.TabIndex = 1;
            this.comboBoxRoles.SelectedIndexChanged += this.RolesSelectedIndexChanged;
            // 
            // btnOK
            // 
            this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.Location = new System.Drawing.Point(334, 233);
            this.btnOK.Name = global::App.Resources.StringTable.CachedString898();
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 2;
            this.btnOK.Text = global::App.Resources.StringTable.OkText();
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += this.BtnOkClick;
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(415, 233);
            this.btnCancel.Name = global::App.Resources.StringTable.CancelButtonName();
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 3;
            this.btnCancel.Text = global::App.Resources.StringTable.CachedString792();
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += this.BtnCancelClick;
            // 
            // labelStatus
            // 
            this.labelStatus.AutoSize = true;
            this.labelStatus.Location = new System.Drawing.Point(12, 106);
            this.labelStatus.Name = global::App.Resources.StringTable.CachedString935();
            this.labelStatus.Size = new System.Drawing.Size(60, 13);
            this.labelStatus.TabIndex = 5;
            this.labelStatus.Text = global::App.Resources.StringTable.StatusLabelText();
            // 
            // groupDescription
            // 
            this.groupDescription.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupDescription.Location = new System.Drawing.Point(15, 122);
            this.groupDescription.MaxLength = 32768;
            this.groupDescription.Multiline = true;
            this.groupDescription.Name = global::App.Resources.StringTable.RoleDescriptionTextBoxName();
            this.groupDescription.ReadOnly = true;
            this.groupDescription.Size = new System.Drawing.Size(475, 105);
            this.groupDescription.TabIndex = 21;
            // 
            // labelActiveRole
            // 
            this.labelActiveRole.AutoSize = true;
            this.labelActiveRole.Font = new System.Drawing.Font(global::App.Resources.StringTable.DefaultFontFamily(), 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.labelActiveRole.Location = new System.Drawing.Point(163, 56);
            this.labelActiveRole.Name = global::App.Resources.StringTable.ActiveRoleLabelName();
            this.labelActiveRole.Size = new System.Drawing.Size(75, 13);
            this.labelActiveRole.TabIndex = 23;
            this.labelActiveRole.Text = global::App.Resources.StringTable.ValueLabelText();
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(12, 56);
            this.label3.Name = global::App.Resources.StringTable.ActiveRoleCaptionLabelName();
            this.label3.Size = new System.Drawing.Size(146, 13);
            this.label3.TabIndex = 22;
            this.label3.Text = global::App.Resources.StringTable.ActiveRoleCaptionText();
            // 
            // RoleAssignmentForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(498, 266);
            this.Controls.Add(this.labelActiveRole);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.groupDescription);
            this.Controls.Add(this.labelStatus);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.comboBoxRoles);
            this.Controls.Add(this.labelProjectGroup);
            this.Controls.Add(this.labelProjectGroupValue);
            this.Controls.Add(this.labelUserValue);
            this.Controls.Add(this.labelUserCaption);
            this.Controls.Add(this.labelProjectGroupCaption);
            this.Font = new System.Drawing.Font(global::App.Resources.StringTable.DefaultFontFamily(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject(global::App.Resources.StringTable.FormIconKey())));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = global::App.Resources.StringTable.RoleAssignmentFormName();
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = global::App.Resources.StringTable.RoleAssignmentTitle();
            this.Load += this.FormLoad;
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(RoleAssignmentForm));

        private bool IsSelectedRole(GARTARO.Domain.Role role)
        {
            return role.Id == this.selectedRole.Id;
        }
    }
}
