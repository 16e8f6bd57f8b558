using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using GARTARO.Domain;
using OBVEVO.Common;

namespace GARTARO.Data.CS.UserPermission.Forms
{
    /// <summary>
    /// The program's users (Pro and ProPlus editions): the list, a new user, a user's profile, the user's roles in
    /// the work groups (ProPlus) and the removal of a user. With a manager id only that manager's users are listed.
    /// Laid out like the other permission dialogs.
    /// </summary>
    public class FormUserListEnterprise : Form
    {
        private readonly IDbConnection _conn;
        private readonly User _currentUser;
        private readonly Guid _managerId;
        private readonly bool _isProPlus;
        private readonly UserPermissionController _controller;
        private readonly ListBox lbUsers = new ListBox { Width = 300, Height = 180, DisplayMember = "Login" };
        private readonly TextBox txtLogin = new TextBox { Width = 300 };

        /// <summary>Raised after a user's role in a work group has been changed in the database.</summary>
        public event Action ChangedUserRoleProjectGroups;

        public FormUserListEnterprise(IDbConnection conn, User currentUser, Guid managerId, bool isProPlus)
        {
            _conn = conn;
            _currentUser = currentUser;
            _managerId = managerId;
            _isProPlus = isProPlus;
            _controller = new UserPermissionController(conn);

            var table = DialogLayout.Fields(this, "Пользователи", false);
            ClientSize = new Size(480, 360);
            DialogLayout.Add(table, "Пользователи:", lbUsers);
            DialogLayout.Add(table, "Новый логин:", txtLogin);
            DialogLayout.OkButton(this, "Закрыть").DialogResult = DialogResult.OK;
            var buttons = new FlowLayoutPanel { AutoSize = true };
            buttons.Controls.Add(MakeButton("Добавить", AddUser));
            buttons.Controls.Add(MakeButton("Профиль", EditProfile));
            if (_isProPlus)
            {
                buttons.Controls.Add(MakeButton("Уровни доступа", EditRoles));
            }
            buttons.Controls.Add(MakeButton("Удалить", DeleteUser));
            DialogLayout.Add(table, string.Empty, buttons);
            LoadUsers();
        }

        private static Button MakeButton(string text, Action onClick)
        {
            var button = new Button { Text = text, AutoSize = true };
            button.Click += (s, e) => onClick();
            return button;
        }

        private void LoadUsers()
        {
            IList<User> users = _managerId == Guid.Empty ? _controller.GetUserList() : _controller.GetUserList(_managerId);
            lbUsers.Items.Clear();
            foreach (User user in users)
            {
                lbUsers.Items.Add(user);
            }
        }

        private User SelectedUser => lbUsers.SelectedItem as User;

        /// <summary>A new user gets the typed login; in ProPlus the work-group roles are chosen before it is saved.</summary>
        private void AddUser()
        {
            string login = txtLogin.Text.Trim();
            if (login.Length == 0)
            {
                Alert.Warning(this, "Введите логин нового пользователя");
                return;
            }
            var user = new User { Id = Guid.NewGuid(), ManagerId = _managerId, Login = login, FullName = login, Password = string.Empty, Position = string.Empty, Email = string.Empty };
            if (_isProPlus)
            {
                using (var form = new FormUserRolesList(_conn, _currentUser, user, true, false))
                {
                    if (form.ShowDialog(this) != DialogResult.OK)
                    {
                        return;
                    }
                    user.UserRoles = form.SelectedUserRoles;
                }
            }
            else
            {
                user.UserRoles = _controller.GetInitialProjectGroupRoles();
            }
            _controller.CreateUser(user, _managerId);
            txtLogin.Clear();
            LoadUsers();
        }

        private void EditProfile()
        {
            User user = SelectedUser;
            if (user == null)
            {
                return;
            }
            using (var form = new FormUserPropsEnterprise(_conn, _currentUser, user, false))
            {
                if (form.ShowDialog(this) == DialogResult.OK)
                {
                    _controller.UpdateUser(form.SelectedUser);
                    LoadUsers();
                }
            }
        }

        private void EditRoles()
        {
            User user = SelectedUser;
            if (user == null)
            {
                return;
            }
            using (var form = new FormUserRolesList(_conn, _currentUser, user, false, false))
            {
                form.ChangedUserRoleProjectGroups += OnChangedUserRoleProjectGroups;
                try
                {
                    form.ShowDialog(this);
                }
                finally
                {
                    form.ChangedUserRoleProjectGroups -= OnChangedUserRoleProjectGroups;
                }
            }
        }

        private void OnChangedUserRoleProjectGroups()
        {
            ChangedUserRoleProjectGroups?.Invoke();
        }

        private void DeleteUser()
        {
            User user = SelectedUser;
            if (user == null || !Alert.YesNo(this, "Удалить пользователя " + user.Login + "?"))
            {
                return;
            }
            if (_controller.DeleteUser(user))
            {
                LoadUsers();
            }
        }
    }
}
