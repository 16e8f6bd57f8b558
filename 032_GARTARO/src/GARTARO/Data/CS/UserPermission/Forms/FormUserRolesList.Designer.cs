namespace GARTARO.Data.CS.UserPermission.Forms
{
    partial class FormUserRolesList
    {
        /// <summary>
        /// Контейнер компонентов формы.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Освобождает используемые ресурсы.
        /// </summary>
        /// <param name="disposing">true, если управляемые ресурсы должны быть освобождены.</param>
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormUserRolesList));
            this.pnlBottom = new System.Windows.Forms.Panel();
            this.btnClose = new System.Windows.Forms.Button();
            this.btnChangeUserRole = new System.Windows.Forms.Button();
            this.lblUserRolesInProjectGroup = new System.Windows.Forms.Label();
            this.pnlTop = new System.Windows.Forms.Panel();
            this.lblUserFullName = new System.Windows.Forms.Label();
            this.lblUserFull = new System.Windows.Forms.Label();
            this.lvUserRoleList = new System.Windows.Forms.ListView();
            this.chProjectGroup = new System.Windows.Forms.ColumnHeader();
            this.chUserRole = new System.Windows.Forms.ColumnHeader();
            this.pnlBottom.SuspendLayout();
            this.pnlTop.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlBottom
            // 
            this.pnlBottom.Controls.Add(this.btnClose);
            this.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlBottom.Location = new System.Drawing.Point(0, 414);
            this.pnlBottom.Name = "pnlBottom";
            this.pnlBottom.Size = new System.Drawing.Size(800, 36);
            this.pnlBottom.TabIndex = 2;
            // 
            // btnClose
            // 
            this.btnClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnClose.Location = new System.Drawing.Point(698, 6);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new System.Drawing.Size(96, 24);
            this.btnClose.TabIndex = 0;
            this.btnClose.Text = "Закрыть";
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // btnChangeUserRole
            // 
            this.btnChangeUserRole.Location = new System.Drawing.Point(634, 35);
            this.btnChangeUserRole.Name = "btnChangeUserRole";
            this.btnChangeUserRole.Size = new System.Drawing.Size(160, 23);
            this.btnChangeUserRole.TabIndex = 9;
            this.btnChangeUserRole.Text = "Изменить уровень доступа";
            this.btnChangeUserRole.UseVisualStyleBackColor = true;
            this.btnChangeUserRole.Click += new System.EventHandler(this.btnChangeUserRole_Click);
            // 
            // lblUserRolesInProjectGroup
            // 
            this.lblUserRolesInProjectGroup.AutoSize = true;
            this.lblUserRolesInProjectGroup.Location = new System.Drawing.Point(12, 47);
            this.lblUserRolesInProjectGroup.Name = "lblUserRolesInProjectGroup";
            this.lblUserRolesInProjectGroup.Size = new System.Drawing.Size(191, 13);
            this.lblUserRolesInProjectGroup.TabIndex = 8;
            this.lblUserRolesInProjectGroup.Text = "Уровни доступа в рабочих группах:";
            // 
            // pnlTop
            // 
            this.pnlTop.Controls.Add(this.lblUserFullName);
            this.pnlTop.Controls.Add(this.lblUserFull);
            this.pnlTop.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlTop.Location = new System.Drawing.Point(0, 0);
            this.pnlTop.Name = "pnlTop";
            this.pnlTop.Size = new System.Drawing.Size(800, 31);
            this.pnlTop.TabIndex = 11;
            // 
            // lblUserFullName
            // 
            this.lblUserFullName.AutoSize = true;
            this.lblUserFullName.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblUserFullName.Location = new System.Drawing.Point(83, 9);
            this.lblUserFullName.Name = "lblUserFullName";
            this.lblUserFullName.Size = new System.Drawing.Size(75, 13);
            this.lblUserFullName.TabIndex = 9;
            this.lblUserFullName.Text = "Неизвестно";
            // 
            // lblUserFull
            // 
            this.lblUserFull.AutoSize = true;
            this.lblUserFull.Location = new System.Drawing.Point(10, 9);
            this.lblUserFull.Name = "lblUserFull";
            this.lblUserFull.Size = new System.Drawing.Size(67, 13);
            this.lblUserFull.TabIndex = 8;
            this.lblUserFull.Text = "Сотрудник:";
            // 
            // lvUserRoleList
            // 
            this.lvUserRoleList.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chProjectGroup,
            this.chUserRole});
            this.lvUserRoleList.Font = new System.Drawing.Font("Segoe UI Light", 13F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lvUserRoleList.FullRowSelect = true;
            this.lvUserRoleList.GridLines = true;
            this.lvUserRoleList.HideSelection = false;
            this.lvUserRoleList.Location = new System.Drawing.Point(9, 64);
            this.lvUserRoleList.Name = "lvUserRoleList";
            this.lvUserRoleList.Size = new System.Drawing.Size(785, 350);
            this.lvUserRoleList.TabIndex = 12;
            this.lvUserRoleList.UseCompatibleStateImageBehavior = false;
            this.lvUserRoleList.View = System.Windows.Forms.View.Details;
            this.lvUserRoleList.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.lvUserRoleList_MouseDoubleClick);
            // 
            // chProjectGroup
            // 
            this.chProjectGroup.Text = "Рабочая группа";
            this.chProjectGroup.Width = 583;
            // 
            // chUserRole
            // 
            this.chUserRole.Text = "Уровень доступа";
            this.chUserRole.Width = 191;
            // 
            // FormUserRolesList
            // 
            this.AcceptButton = this.btnClose;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(800, 450);
            this.Controls.Add(this.lvUserRoleList);
            this.Controls.Add(this.pnlTop);
            this.Controls.Add(this.btnChangeUserRole);
            this.Controls.Add(this.lblUserRolesInProjectGroup);
            this.Controls.Add(this.pnlBottom);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormUserRolesList";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Уровни доступа пользователя к информации в рабочих группах";
            this.Load += new System.EventHandler(this.FormUserRolesList_Load);
            this.pnlBottom.ResumeLayout(false);
            this.pnlTop.ResumeLayout(false);
            this.pnlTop.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Panel pnlBottom;
        private System.Windows.Forms.Button btnClose;
        private System.Windows.Forms.Button btnChangeUserRole;
        private System.Windows.Forms.Label lblUserRolesInProjectGroup;
        private System.Windows.Forms.Panel pnlTop;
        private System.Windows.Forms.Label lblUserFullName;
        private System.Windows.Forms.Label lblUserFull;
        private System.Windows.Forms.ListView lvUserRoleList;
        private System.Windows.Forms.ColumnHeader chProjectGroup;
        private System.Windows.Forms.ColumnHeader chUserRole;
    }
}
