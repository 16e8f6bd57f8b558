namespace App.DocumentScanning {
    partial class ProjectGroupPickerForm {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Panel bottomPanel;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Label labelCurrentProjectGroup;
        private System.Windows.Forms.Label labelTransferTo;
        private System.Windows.Forms.Label labelTransferMethod;
        private System.Windows.Forms.ComboBox comboBoxProjectGroups;
        private System.Windows.Forms.Label labelCurrentProjectGroupValue;
        private System.Windows.Forms.Label labelCurrentProjectGroupWhereFrom;

        private void BtnOkClick(object sender, System.EventArgs e) {
            this.SelectedProjectGroup = System.Linq.Enumerable.FirstOrDefault(this.projectGroups, this.IsSelectedGroup);
            this.DialogResult = System.Windows.Forms.DialogResult.OK;
            global::Api.ReportUploader.GetInstance().Track(global::App.Resources.StringTable.ProjectTransferTrackCategory(), global::App.Resources.StringTable.ProjectTransferTrackAction(), global::App.Resources.StringTable.ProjectTransferTitle());
            this.Close();
        }

        private void BtnCancelClick(object sender, System.EventArgs e) {
            this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.Close();
        }

        private void FormLoad(object sender, System.EventArgs e) {
            this.BindData();
            this.ScaleForDpi();
        }

        private void ScaleForDpi() {
            float scale = 1f;
            float defaultDpi = 96f;
            using (System.Drawing.Graphics graphics = this.CreateGraphics()) {
                scale = graphics.DpiX / defaultDpi;
            }

            if (scale == 1f || this.AutoScaleMode == System.Windows.Forms.AutoScaleMode.Font) {
                return;
            }

            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.Scale(new System.Drawing.SizeF(scale, scale));
        }

        private void BindData() {
            this.comboBoxProjectGroups.Items.Clear();
            this.comboBoxProjectGroups.DataSource = this.projectGroups;
            this.comboBoxProjectGroups.DisplayMember = global::App.Resources.StringTable.TitleMemberName();
            this.comboBoxProjectGroups.ValueMember = global::App.Resources.StringTable.IdMemberName();
            this.labelCurrentProjectGroupWhereFrom.Text = this.transferTargetText;
            this.labelCurrentProjectGroupValue.Text = this.currentProjectGroupText;
        }

        protected override void Dispose(bool disposing) {
            if (disposing && (this.components != null)) {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }

        private void InitializeComponent() {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(global::App.DocumentScanning.ProjectGroupPickerForm));
            this.bottomPanel = new System.Windows.Forms.Panel();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.labelCurrentProjectGroup = new System.Windows.Forms.Label();
            this.labelTransferTo = new System.Windows.Forms.Label();
            this.labelTransferMethod = new System.Windows.Forms.Label();
            this.comboBoxProjectGroups = new System.Windows.Forms.ComboBox();
            this.labelCurrentProjectGroupValue = new System.Windows.Forms.Label();
            this.labelCurrentProjectGroupWhereFrom = new System.Windows.Forms.Label();
            this.bottomPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // bottomPanel
            // 
            this.bottomPanel.Controls.Add(this.btnOK);
            this.bottomPanel.Controls.Add(this.btnCancel);
            this.bottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.bottomPanel.Location = new System.Drawing.Point(0, 177);
            this.bottomPanel.Name = global::App.Resources.StringTable.BottomPanelName();
            this.bottomPanel.Size = new System.Drawing.Size(474, 34);
            this.bottomPanel.TabIndex = 2;
            // 
            // btnOK
            // 
            this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOK.Location = new System.Drawing.Point(298, 5);
            this.btnOK.Name = global::App.Resources.StringTable.ProjectTransferOkButtonName();
            this.btnOK.Size = new System.Drawing.Size(88, 23);
            this.btnOK.TabIndex = 1;
            this.btnOK.Text = global::App.Resources.StringTable.ProjectTransferOkButtonText();
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += this.BtnOkClick;
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.Location = new System.Drawing.Point(392, 5);
            this.btnCancel.Name = global::App.Resources.StringTable.ProjectTransferCancelButtonName();
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 0;
            this.btnCancel.Text = global::App.Resources.StringTable.CancelText();
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += this.BtnCancelClick;
            // 
            // labelCurrentProjectGroup
            // 
            this.labelCurrentProjectGroup.AutoSize = true;
            this.labelCurrentProjectGroup.Location = new System.Drawing.Point(9, 9);
            this.labelCurrentProjectGroup.Name = global::App.Resources.StringTable.CurrentProjectGroupLabelName();
            this.labelCurrentProjectGroup.Size = new System.Drawing.Size(125, 13);
            this.labelCurrentProjectGroup.TabIndex = 3;
            this.labelCurrentProjectGroup.Text = global::App.Resources.StringTable.CurrentProjectGroupLabelText();
            // 
            // labelTransferTo
            // 
            this.labelTransferTo.AutoSize = true;
            this.labelTransferTo.Location = new System.Drawing.Point(9, 60);
            this.labelTransferTo.Name = global::App.Resources.StringTable.CachedString938();
            this.labelTransferTo.Size = new System.Drawing.Size(157, 13);
            this.labelTransferTo.TabIndex = 4;
            this.labelTransferTo.Text = global::App.Resources.StringTable.TransferToLabelText();
            // 
            // labelTransferMethod
            // 
            this.labelTransferMethod.AutoSize = true;
            this.labelTransferMethod.Location = new System.Drawing.Point(9, 108);
            this.labelTransferMethod.Name = global::App.Resources.StringTable.CachedString935();
            this.labelTransferMethod.Size = new System.Drawing.Size(369, 13);
            this.labelTransferMethod.TabIndex = 5;
            this.labelTransferMethod.Text = global::App.Resources.StringTable.TransferMethodLabelText();
            // 
            // comboBoxProjectGroups
            // 
            this.comboBoxProjectGroups.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxProjectGroups.FormattingEnabled = true;
            this.comboBoxProjectGroups.Location = new System.Drawing.Point(8, 127);
            this.comboBoxProjectGroups.Name = global::App.Resources.StringTable.ProjectGroupsComboBoxName();
            this.comboBoxProjectGroups.Size = new System.Drawing.Size(457, 21);
            this.comboBoxProjectGroups.TabIndex = 6;
            // 
            // labelCurrentProjectGroupValue
            // 
            this.labelCurrentProjectGroupValue.Font = new System.Drawing.Font(global::App.Resources.StringTable.DefaultFontFamily(), 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.labelCurrentProjectGroupValue.Location = new System.Drawing.Point(9, 24);
            this.labelCurrentProjectGroupValue.Name = global::App.Resources.StringTable.CurrentProjectGroupValueLabelName();
            this.labelCurrentProjectGroupValue.Size = new System.Drawing.Size(453, 31);
            this.labelCurrentProjectGroupValue.TabIndex = 7;
            this.labelCurrentProjectGroupValue.Text = global::App.Resources.StringTable.CurrentProjectGroupValueLabelText();
            // 
            // labelCurrentProjectGroupWhereFrom
            // 
            this.labelCurrentProjectGroupWhereFrom.Font = new System.Drawing.Font(global::App.Resources.StringTable.DefaultFontFamily(), 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.labelCurrentProjectGroupWhereFrom.Location = new System.Drawing.Point(9, 75);
            this.labelCurrentProjectGroupWhereFrom.Name = global::App.Resources.StringTable.TransferTargetLabelName();
            this.labelCurrentProjectGroupWhereFrom.Size = new System.Drawing.Size(453, 31);
            this.labelCurrentProjectGroupWhereFrom.TabIndex = 8;
            this.labelCurrentProjectGroupWhereFrom.Text = global::App.Resources.StringTable.TransferTargetLabelText();
            // 
            // ProjectGroupPickerForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(474, 211);
            this.Controls.Add(this.labelCurrentProjectGroupWhereFrom);
            this.Controls.Add(this.labelCurrentProjectGroupValue);
            this.Controls.Add(this.comboBoxProjectGroups);
            this.Controls.Add(this.labelTransferMethod);
            this.Controls.Add(this.labelTransferTo);
            this.Controls.Add(this.labelCurrentProjectGroup);
            this.Controls.Add(this.bottomPanel);
            this.Font = new System.Drawing.Font(global::App.Resources.StringTable.DefaultFontFamily(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject(global::App.Resources.StringTable.FormIconKey())));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = global::App.Resources.StringTable.ProjectTransferFormName();
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = global::App.Resources.StringTable.ProjectTransferTitle();
            this.Load += new System.EventHandler(this.FormLoad);
            this.bottomPanel.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private bool IsSelectedGroup(GARTARO.Domain.ProjectGroup projectGroup) {
            return projectGroup.Id == ((int)(this.comboBoxProjectGroups.SelectedValue));
        }
    }
}
