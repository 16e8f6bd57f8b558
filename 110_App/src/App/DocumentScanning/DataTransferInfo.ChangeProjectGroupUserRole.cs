/*
 * Shows a dialog for changing one user's role in a project group. The load handler works out the
 * logged-in user's access level for that group, keeps only the roles at or above that level, and
 * binds them to the combo box with the current role preselected. Each selection change stores the
 * chosen role in selectedRole and shows its description. The caller reads selectedRole once the
 * dialog closes with OK.
 */
namespace App.DocumentScanning {
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;
    using System.Windows.Forms;
    using GARTARO.Domain;
    using App.Resources;
    using log4net;
    using Dialogs;

    public partial class RoleAssignmentForm : Form {
        private readonly IDbConnection connection;
        private readonly User loginingUser;
        private readonly User userMdm;
        private readonly ProjectGroupUserRole projectGroupUserRole;
        /// <summary>
        /// Roles offered in the combo box; filled in FormLoad and also searched by the selection
        /// handler, so it must be set before BindData runs.
        /// </summary>
        private IList<Role> roles;
        /// <summary>
        /// Set on every non-empty selection change, so it holds the last role picked, including the
        /// preselected current role.
        /// </summary>
        public Role selectedRole;

        public RoleAssignmentForm() {
            this.InitializeComponent();
        }

        public RoleAssignmentForm(IDbConnection connection, User loginingUser, User userMdm, ProjectGroupUserRole projectGroupUserRole) {
            this.InitializeComponent();
            this.userMdm = userMdm;
            this.projectGroupUserRole = projectGroupUserRole;
            this.connection = connection;
            this.loginingUser = loginingUser;
        }

        private void BtnOkClick(object sender, EventArgs e) {
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        private void BtnCancelClick(object sender, EventArgs e) {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        private void FormLoad(object sender, EventArgs e) {
            // Fallback level used when the logged-in user has no role in this group:
            // FirstOrDefault then yields null, reading Role throws, and the empty catch keeps 2.
            int accessLevel = 2;
            try {
                accessLevel = this.loginingUser.UserRoles.FirstOrDefault(userRole => userRole.ProjectGroup.Id == this.projectGroupUserRole.ProjectGroup.Id).Role.AccessLevel;
            } catch {
            }

            RoleService roleService = new RoleService(this.connection);
            // Keeps roles whose level is at least the user's own; with level 3, roles at 1 and 2
            // are dropped and 3 and above are shown.
            this.roles = roleService.GetAllRoles().Where(role => role.AccessLevel >= accessLevel).ToList();
            this.BindData();
            this.ScaleForDpi();
        }

        private void ScaleForDpi() {
            float scale = 1f;
            float defaultDpi = 96f;
            using (System.Drawing.Graphics graphics = this.CreateGraphics()) {
                scale = graphics.DpiX / defaultDpi;
            }

            // Nothing is rescaled at 96 DPI (ratio 1) or when font autoscaling has already scaled
            // the form; otherwise at 144 DPI every control grows by 1.5.
            if (scale == 1f || this.AutoScaleMode == System.Windows.Forms.AutoScaleMode.Font) {
                return;
            }

            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.Scale(new System.Drawing.SizeF(scale, scale));
        }

        private void BindData() {
            this.comboBoxRoles.Items.Clear();
            this.comboBoxRoles.DataSource = this.roles;
            this.comboBoxRoles.DisplayMember = StringTable.TitleMemberName();
            this.comboBoxRoles.ValueMember = StringTable.IdMemberName();
            // Shows the login alone when the full name is null or empty, otherwise the formatted
            // full name together with the login.
            this.labelUserValue.Text = this.userMdm.Login;
            if (!string.IsNullOrEmpty(this.userMdm.FullName)) {
                this.labelUserValue.Text = string.Format(StringTable.UserWithLoginFormat(), this.userMdm.FullName, this.userMdm.Login);
            }

            this.labelProjectGroupValue.Text = this.projectGroupUserRole.ProjectGroup.Title;
            this.labelActiveRole.Text = this.projectGroupUserRole.Role.Title;
            // Preselects the role whose id matches the current role; if none qualifies, no role
            // is selected.
            for (int i = 0; i < this.comboBoxRoles.Items.Count; i++) {
                if (((Role)this.comboBoxRoles.Items[i]).Id == this.projectGroupUserRole.Role.Id) {
                    // Setting the index raises RolesSelectedIndexChanged, which fills selectedRole
                    // and the description before the user does anything.
                    this.comboBoxRoles.SelectedIndex = i;
                    break;
                }
            }
        }

        private void RolesSelectedIndexChanged(object sender, EventArgs e) {
            if (this.comboBoxRoles.SelectedIndex == -1) {
                return;
            }

            // Assigned before the description lookup because IsSelectedRole compares against this
            // field.
            this.selectedRole = (Role)this.comboBoxRoles.SelectedItem;

            // view role description
            this.groupDescription.Text = this.roles.FirstOrDefault(this.IsSelectedRole).Description;

            // add scroll           
            if (this.groupDescription.Text.Length > 370) {
                // Reached only for descriptions over 370 characters; one of exactly 370 falls
                // through and gets no scroll bar.
                this.groupDescription.ScrollBars = ScrollBars.Vertical;
                return;
            }

            this.groupDescription.ScrollBars = ScrollBars.None;
        }
    }
}
