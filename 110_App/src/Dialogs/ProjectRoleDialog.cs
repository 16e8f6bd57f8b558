/*
 * Shows one user's project groups with the role held in each, and lets the current user change a
 * role through RoleAssignmentForm. On load, the roles are fetched, the list view is filled and the
 * form is scaled to the screen DPI. For an existing user, each change is saved at once through
 * UserAdministration and RolesChanged is raised. For a new user, changes stay in the in-memory
 * list that UserRoles exposes. After each edit attempt the list is reloaded and redrawn.
 */
using GARTARO.Domain;
using AmaCore;
using App.DocumentScanning;
using App.Messages;
using App.Reporting2;
using App.Resources;
using log4net;
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Dialogs
{
    public class ProjectRoleDialog : Form
    {
        private static readonly ILog Log = LogManager.GetLogger(typeof(ProjectRoleDialog));

        private readonly IDbConnection connection;

        private readonly User currentUser;

        private readonly User editedUser;

        /// <summary>
        /// Decides whether a role change is saved to the database or only kept in userRoles.
        /// </summary>
        private readonly bool isNewUser;

        /// <summary>
        /// When true, the edit button and double-click both do nothing.
        /// </summary>
        private readonly bool readOnly;

        private readonly UserAdministration userAdministration;

        /// <summary>
        /// For a new user, this list is the only record of role edits.
        /// </summary>
        private System.Collections.Generic.IList<ProjectGroupUserRole> userRoles;

        public System.Collections.Generic.IList<ProjectGroupUserRole> UserRoles
        {
            get
            {
                return this.userRoles;
            }
        }

        public event System.Action RolesChanged;

        public ProjectRoleDialog()
        {
            this.InitializeComponent();
        }

        public ProjectRoleDialog(IDbConnection connection, User currentUser, User editedUser, bool isNewUser, bool readOnly)
        {
            this.InitializeComponent();
            this.currentUser = currentUser;
            this.editedUser = editedUser;
            this.isNewUser = isNewUser;
            this.readOnly = readOnly;
            this.connection = connection;
            this.userAdministration = new UserAdministration(this.connection);
        }

        private void okButton_Click(object sender, EventArgs e)
        {
            base.DialogResult = DialogResult.OK;
            base.Close();
        }

        private void editRoleButton_Click(object sender, EventArgs e)
        {
            if (!this.readOnly)
            {
                this.EditSelectedRole();
            }
        }

        private void ProjectRoleDialog_Load(object sender, EventArgs e)
        {
            this.LoadRoles();
            this.FillRoleList();
            this.ScaleForDpi();
        }

        /// <summary>
        /// Scales by horizontal DPI divided by 96. At 144 DPI the factor is 1.5 and the form grows
        /// by half; at 96 the method returns early. Font-based automatic scaling is switched off
        /// first, so only the manual factor is applied.
        /// </summary>
        private void ScaleForDpi()
        {
            float num = 1f;
            float num2 = 96f;
            using (Graphics graphics = base.CreateGraphics())
            {
                num = graphics.DpiX / num2;
            }
            if (num == 1f)
            {
                return;
            }
            this.AutoScaleMode = AutoScaleMode.None;
            base.Scale(new SizeF(num, num));
        }

        /// <summary>
        /// For a new user, roles come from GetAllUserRoles only while the list is null or empty, so
        /// in-memory edits survive the reload after each edit. For an existing user, the roles are
        /// always re-read from the database.
        /// </summary>
        private void LoadRoles()
        {
            if (this.isNewUser)
            {
                if (this.userRoles == null || this.userRoles.Count == 0)
                {
                    this.userRoles = this.userAdministration.GetAllUserRoles();
                    return;
                }
            }
            else
            {
                this.userRoles = this.userAdministration.GetUserRoles(this.editedUser);
            }
        }

        private void FillRoleList()
        {
            if (string.IsNullOrEmpty(this.editedUser.FullName))
            {
                this.userNameLabel.Text = this.editedUser.Login;
            }
            else
            {
                this.userNameLabel.Text = this.editedUser.FullName;
            }
            this.rolesListView.Items.Clear();
            foreach (ProjectGroupUserRole projectGroupUserRole in this.userRoles)
            {
                // The group Id stored in Tag is how EditSelectedRole finds the matching entry in
                // userRoles.
                ListViewItem listViewItem = new ListViewItem
                {
                    Text = projectGroupUserRole.ProjectGroup.Title,
                    Tag = projectGroupUserRole.ProjectGroup.Id
                };
                listViewItem.SubItems.Add(new ListViewItem.ListViewSubItem
                {
                    Text = projectGroupUserRole.Role.Title.ToString()
                });
                listViewItem.SubItems.Add(new ListViewItem.ListViewSubItem
                {
                    Text = projectGroupUserRole.Role.Title.ToString()
                });
                this.rolesListView.Items.Add(listViewItem);
            }
        }

        /// <summary>
        /// Edits the first selected row. It returns early, with no reload, when nothing is selected
        /// or the current user lacks access to the group. Otherwise the list is reloaded after the
        /// form closes, whether or not OK was chosen. Any exception is caught and shown in a
        /// message box instead of propagating, and the reload still follows.
        /// </summary>
        private void EditSelectedRole()
        {
            try
            {
                if (this.rolesListView.SelectedItems == null || this.rolesListView.SelectedItems.Count == 0)
                {
                    return;
                }
                ListViewItem listViewItem = this.rolesListView.SelectedItems[0];
                int projectGroupId = (int)listViewItem.Tag;
                ProjectGroupUserRole projectGroupUserRole = this.userRoles.FirstOrDefault((ProjectGroupUserRole item) => item.ProjectGroup.Id == projectGroupId);
                ProjectGroup projectGroup = projectGroupUserRole.ProjectGroup;
                if (!UserRoleChecker.HasGroupAccess(this.currentUser, projectGroup, ReportBuilder.a()))
                {
                    MessageDisplay.ShowWarning(this, UserRoleChecker.GetValidationErrorMessage());
                    return;
                }
                using (RoleAssignmentForm roleForm = new RoleAssignmentForm(this.connection, this.currentUser, this.editedUser, projectGroupUserRole))
                {
                    if (roleForm.ShowDialog() == DialogResult.OK)
                    {
                        Role role = roleForm.selectedRole;
                        if (!this.isNewUser)
                        {
                            this.userAdministration.AssignUserRole(this.editedUser, projectGroupUserRole.ProjectGroup, role);
                            if (this.RolesChanged != null)
                            {
                                this.RolesChanged();
                            }
                        }
                        else
                        {
                            // For a new user, the role is replaced on the in-memory entry, so
                            // nothing reaches the database here.
                            this.userRoles.FirstOrDefault((ProjectGroupUserRole item) => item.ProjectGroup.Id == projectGroupId).Role = role;
                        }
                    }
                }
            }
            catch
            {
                MessageBox.Show(StringTable.Ckg());
            }
            this.LoadRoles();
            this.FillRoleList();
        }

        private void rolesListView_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            if (this.rolesListView.SelectedItems != null && this.rolesListView.SelectedItems.Count > 0 && !this.readOnly)
            {
                this.EditSelectedRole();
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        private IContainer components;

        private Panel bottomPanel;

        private Button okButton;

        private Button editRoleButton;

        private Label hintLabel;

        private Panel topPanel;

        private Label userNameLabel;

        private Label userCaptionLabel;

        private ListView rolesListView;

        private ColumnHeader groupColumn;

        private ColumnHeader roleColumn;

        /// <summary>
        /// Builds the layout: a top panel with the user name, a hint and edit button, the role list
        /// with group and role columns, and a bottom panel whose OK button is the accept button.
        /// The Load handler is wired last.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager ComponentResourceManager = new ComponentResourceManager(typeof(ProjectRoleDialog));
            this.bottomPanel = new Panel();
            this.okButton = new Button();
            this.editRoleButton = new Button();
            this.hintLabel = new Label();
            this.topPanel = new Panel();
            this.userNameLabel = new Label();
            this.userCaptionLabel = new Label();
            this.rolesListView = new ListView();
            this.groupColumn = new System.Windows.Forms.ColumnHeader();
            this.roleColumn = new System.Windows.Forms.ColumnHeader();
            this.bottomPanel.SuspendLayout();
            this.topPanel.SuspendLayout();
            base.SuspendLayout();
            this.bottomPanel.Controls.Add(this.okButton);
            this.bottomPanel.Dock = DockStyle.Bottom;
            this.bottomPanel.Location = new Point(0, 414);
            this.bottomPanel.Name = StringTable.lt();
            this.bottomPanel.Size = new Size(800, 36);
            this.bottomPanel.TabIndex = 2;
            this.okButton.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
            this.okButton.Location = new Point(698, 6);
            this.okButton.Name = StringTable.CachedString793();
            this.okButton.Size = new Size(96, 24);
            this.okButton.TabIndex = 0;
            this.okButton.Text = StringTable.bv();
            this.okButton.UseVisualStyleBackColor = true;
            this.okButton.Click += new EventHandler(this.okButton_Click);
            this.editRoleButton.Location = new Point(634, 35);
            this.editRoleButton.Name = StringTable.CkH();
            this.editRoleButton.Size = new Size(160, 23);
            this.editRoleButton.TabIndex = 9;
            this.editRoleButton.Text = StringTable.CKk();
            this.editRoleButton.UseVisualStyleBackColor = true;
            this.editRoleButton.Click += new EventHandler(this.editRoleButton_Click);
            this.hintLabel.AutoSize = true;
            this.hintLabel.Location = new Point(12, 47);
            this.hintLabel.Name = StringTable.Ckh();
            this.hintLabel.Size = new Size(191, 13);
            this.hintLabel.TabIndex = 8;
            this.hintLabel.Text = StringTable.CkI();
            this.topPanel.Controls.Add(this.userNameLabel);
            this.topPanel.Controls.Add(this.userCaptionLabel);
            this.topPanel.Dock = DockStyle.Top;
            this.topPanel.Location = new Point(0, 0);
            this.topPanel.Name = StringTable.ly();
            this.topPanel.Size = new Size(800, 31);
            this.topPanel.TabIndex = 11;
            this.userNameLabel.AutoSize = true;
            this.userNameLabel.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Bold, GraphicsUnit.Point, 204);
            this.userNameLabel.Location = new Point(83, 9);
            this.userNameLabel.Name = StringTable.Cki();
            this.userNameLabel.Size = new Size(75, 13);
            this.userNameLabel.TabIndex = 9;
            this.userNameLabel.Text = StringTable.rq();
            this.userCaptionLabel.AutoSize = true;
            this.userCaptionLabel.Location = new Point(10, 9);
            this.userCaptionLabel.Name = StringTable.CkJ();
            this.userCaptionLabel.Size = new Size(67, 13);
            this.userCaptionLabel.TabIndex = 8;
            this.userCaptionLabel.Text = StringTable.Ckj();
            this.rolesListView.Columns.AddRange(new ColumnHeader[]
            {
                this.groupColumn,
                this.roleColumn
            });
            this.rolesListView.Font = new Font(StringTable.CKn(), 13f, FontStyle.Regular, GraphicsUnit.Point, 204);
            this.rolesListView.FullRowSelect = true;
            this.rolesListView.GridLines = true;
            this.rolesListView.HideSelection = false;
            this.rolesListView.Location = new Point(9, 64);
            this.rolesListView.Name = StringTable.CkK();
            this.rolesListView.Size = new Size(785, 350);
            this.rolesListView.TabIndex = 12;
            this.rolesListView.UseCompatibleStateImageBehavior = false;
            this.rolesListView.View = View.Details;
            this.rolesListView.MouseDoubleClick += new MouseEventHandler(this.rolesListView_MouseDoubleClick);
            this.groupColumn.Text = StringTable.Cjz();
            this.groupColumn.Width = 583;
            this.roleColumn.Text = StringTable.Ckk();
            this.roleColumn.Width = 191;
            this.AcceptButton = this.okButton;
            base.AutoScaleDimensions = new SizeF(6f, 13f);
            base.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(800, 450);
            base.Controls.Add(this.rolesListView);
            base.Controls.Add(this.topPanel);
            base.Controls.Add(this.editRoleButton);
            base.Controls.Add(this.hintLabel);
            base.Controls.Add(this.bottomPanel);
            this.Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.Icon = (Icon)ComponentResourceManager.GetObject(StringTable.Nz());
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringTable.CkL();
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = StringTable.CkC();
            base.Load += new EventHandler(this.ProjectRoleDialog_Load);
            this.bottomPanel.ResumeLayout(false);
            this.topPanel.ResumeLayout(false);
            this.topPanel.PerformLayout();
            base.ResumeLayout(false);
            base.PerformLayout();
        }
    }
}
