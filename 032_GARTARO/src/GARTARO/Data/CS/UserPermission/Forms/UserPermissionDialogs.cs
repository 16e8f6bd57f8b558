using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using AccountCreation;
using DataAccess;
using DebtorAccounts;
using GARTARO.Domain;
using OBVEVO.Common;

namespace GARTARO.Data.CS.UserPermission.Forms
{
    /// <summary>
    /// The dialogs UserPermissionController and FormUserRolesList open: the work-group list,
    /// the help on access levels, the user's profile and the choice of a user's role in a work group. Their layout is
    /// built in code: a column of captioned fields over an OK/Cancel row.
    /// </summary>
    internal static class DialogLayout
    {
        internal static TableLayoutPanel Fields(Form form, string title, bool withCancel)
        {
            form.Text = title;
            form.StartPosition = FormStartPosition.CenterParent;
            form.FormBorderStyle = FormBorderStyle.FixedDialog;
            form.MinimizeBox = form.MaximizeBox = false;
            form.ClientSize = new Size(480, 320);
            var table = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, AutoScroll = true };
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 36 };
            if (withCancel)
            {
                var cancel = new Button { Text = "Отмена", DialogResult = DialogResult.Cancel };
                buttons.Controls.Add(cancel);
                form.CancelButton = cancel;
            }
            form.Controls.Add(table);
            form.Controls.Add(buttons);
            return table;
        }

        internal static Button OkButton(Form form, string text)
        {
            var ok = new Button { Text = text };
            form.Controls.OfType<FlowLayoutPanel>().First().Controls.Add(ok);
            form.AcceptButton = ok;
            return ok;
        }

        internal static T Add<T>(TableLayoutPanel table, string caption, T control) where T : Control
        {
            table.Controls.Add(new Label { Text = caption, AutoSize = true, Anchor = AnchorStyles.Left });
            table.Controls.Add(control);
            return control;
        }
    }

    /// <summary>
    /// The work groups: the list, a new group (all users get their initial role in it) and the removal of a group
    /// that holds no procedures.
    /// </summary>
    public class FormProjectGroupList : Form
    {
        private readonly IDbConnection _conn;
        private readonly ListBox lbGroups = new ListBox { Width = 300, Height = 180 };
        private readonly TextBox txtTitle = new TextBox { Width = 300 };

        /// <summary>Raised after a group is added.</summary>
        public event Action ProjectGroupAdded;

        public FormProjectGroupList(IDbConnection conn, User user)
        {
            _conn = conn;
            var table = DialogLayout.Fields(this, "Рабочие группы", true);
            DialogLayout.Add(table, "Рабочие группы:", lbGroups);
            DialogLayout.Add(table, "Новая группа:", txtTitle);
            var add = new Button { Text = "Добавить", AutoSize = true };
            var delete = new Button { Text = "Удалить", AutoSize = true };
            DialogLayout.Add(table, string.Empty, add);
            DialogLayout.Add(table, string.Empty, delete);
            add.Click += (s, e) => AddGroup();
            delete.Click += (s, e) => DeleteGroup();
            LoadGroups();
        }

        private void LoadGroups()
        {
            lbGroups.DisplayMember = "Title";
            lbGroups.DataSource = (new ProjectGroupService(_conn).GetProjectGroups() ?? new List<ProjectGroup>()).ToList();
        }

        private void AddGroup()
        {
            if (string.IsNullOrWhiteSpace(txtTitle.Text))
            {
                Alert.Warning(this, "Укажите наименование рабочей группы");
                return;
            }
            new ProjectGroupService(_conn).AssignUserAccessLevels(txtTitle.Text.Trim(), string.Empty);
            txtTitle.Clear();
            LoadGroups();
            ProjectGroupAdded?.Invoke();
        }

        private void DeleteGroup()
        {
            var group = lbGroups.SelectedItem as ProjectGroup;
            if (group == null)
            {
                return;
            }
            var service = new ProjectGroupService(_conn);
            if (service.CountProceduresInProjectGroup(group) > 0)
            {
                Alert.Warning(this, "В рабочей группе есть процедуры, её нельзя удалить");
                return;
            }
            service.DeleteProjectGroup(group);
            LoadGroups();
        }
    }

    /// <summary>
    /// What the access levels mean: the roles with their descriptions as the Role table holds them.
    /// </summary>
    public class FormRolesHelp : Form
    {
        public FormRolesHelp()
        {
            var table = DialogLayout.Fields(this, "Уровни доступа", false);
            DialogLayout.OkButton(this, "Закрыть").DialogResult = DialogResult.OK;
            foreach (Role role in new RoleService(OBVEVO.Data.DB.g_Connection).GetAllRoles().OrderBy(r => r.AccessLevel))
            {
                DialogLayout.Add(table, role.Title, new Label { Text = role.Description, AutoSize = true, MaximumSize = new Size(300, 0) });
            }
        }
    }

    /// <summary>
    /// A user's profile: name, position, e-mail, the task notices and the password (typed twice to change it).
    /// </summary>
    public class FormUserPropsEnterprise : Form
    {
        private readonly User _user;
        private readonly TextBox txtFullName, txtPosition, txtEmail, txtPassword, txtConfirm;
        private readonly CheckBox cbNotify = new CheckBox { Text = "Уведомлять о задачах", AutoSize = true };

        /// <summary>The user with the values entered, when the dialog closes with OK.</summary>
        public User SelectedUser { get; private set; }

        public FormUserPropsEnterprise(IDbConnection conn, User currentUser, User user, bool isProfile)
        {
            _user = user;
            var table = DialogLayout.Fields(this, "Пользователь " + user.Login, true);
            DialogLayout.Add(table, "Логин:", new Label { Text = user.Login, AutoSize = true });
            txtFullName = DialogLayout.Add(table, "ФИО:", new TextBox { Width = 300, Text = user.FullName });
            txtPosition = DialogLayout.Add(table, "Должность:", new TextBox { Width = 300, Text = user.Position });
            txtEmail = DialogLayout.Add(table, "E-mail:", new TextBox { Width = 300, Text = user.Email });
            txtPassword = DialogLayout.Add(table, "Новый пароль:", new TextBox { Width = 300, UseSystemPasswordChar = true });
            txtConfirm = DialogLayout.Add(table, "Подтверждение:", new TextBox { Width = 300, UseSystemPasswordChar = true });
            cbNotify.Checked = user.NotifyAboutTask;
            DialogLayout.Add(table, string.Empty, cbNotify);
            DialogLayout.OkButton(this, "Сохранить").Click += (s, e) => Save();
        }

        private void Save()
        {
            if (txtPassword.Text != txtConfirm.Text)
            {
                Alert.Warning(this, "Пароль и подтверждение не совпадают");
                return;
            }
            SelectedUser = new User
            {
                Id = _user.Id, ManagerId = _user.ManagerId, Login = _user.Login, AccessLevel = _user.AccessLevel, UserRoles = _user.UserRoles,
                Password = txtPassword.Text.Length > 0 ? txtPassword.Text : _user.Password,
                FullName = txtFullName.Text.Trim(), Position = txtPosition.Text.Trim(), Email = txtEmail.Text.Trim(), NotifyAboutTask = cbNotify.Checked
            };
            DialogResult = DialogResult.OK;
        }
    }

    /// <summary>
    /// The choice of a user's role (access level) in one work group.
    /// </summary>
    public class FormChangeUserProjectGroup : Form
    {
        private readonly ComboBox cmbRole = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Width = 300, DisplayMember = "Title" };

        /// <summary>The role chosen, when the dialog closes with OK.</summary>
        public Role SelectedRole { get; private set; }

        public FormChangeUserProjectGroup(IDbConnection conn, User currentUser, User selectedUser, ProjectGroupUserRole userRole)
        {
            var table = DialogLayout.Fields(this, "Уровень доступа пользователя " + selectedUser.Login, true);
            DialogLayout.Add(table, "Рабочая группа:", new Label { Text = userRole.ProjectGroup.Title, AutoSize = true });
            DialogLayout.Add(table, "Уровень доступа:", cmbRole);
            var roles = new RoleService(conn).GetAllRoles().OrderBy(r => r.AccessLevel).ToList();
            cmbRole.DataSource = roles;
            cmbRole.SelectedItem = roles.FirstOrDefault(r => userRole.Role != null && r.AccessLevel == userRole.Role.AccessLevel);
            DialogLayout.OkButton(this, "OK").Click += (s, e) =>
            {
                SelectedRole = cmbRole.SelectedItem as Role;
                DialogResult = SelectedRole != null ? DialogResult.OK : DialogResult.None;
            };
        }
    }
}
