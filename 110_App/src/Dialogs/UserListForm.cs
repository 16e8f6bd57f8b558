/*
 * Lists users in a four-column view and lets the operator add, edit or delete them through an
 * administration object that shares the form's database connection. Users are read on Load, and
 * the add, delete and edit paths re-query and rebuild the view when they finish. Each row carries
 * the user's Id in its subitem tags, which is how a selection is mapped back to a User. Add and
 * delete consult a role checker only when permission checking was requested. Outcomes are queued
 * to a cache and tracked by a report uploader.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using GARTARO.Domain;
using AmaCore;
using Api;
using App.Calendar2;
using App.DocumentScanning;
using App.Messages;
using App.Reporting2;
using AppointmentSync;
using Dialogs2;
using log4net;

namespace Dialogs
{
    public class UserListForm : Form
    {
        /// <summary>
        /// Holds the users from the last LoadUsers call. FillUserList renders this list and
        /// GetSelectedUser searches it by Id, so it must be reloaded before the view is rebuilt.
        /// </summary>
        private IList<User> _users;
        private readonly User _currentUser;
        private readonly Guid _managerId;
        private readonly IDbConnection _connection;
        private readonly UserAdministration _userAdministration;
        /// <summary>
        /// When false, the add and delete permission checks are skipped, and delete finds the
        /// manager through _managerId instead of the current user.
        /// </summary>
        private readonly bool _checkPermissions;
        /// <summary>
        /// Multicast delegate of outside listeners, invoked through RaiseRefresh when an edit
        /// dialog reports that it has closed.
        /// </summary>
        private Action _refresh;

        private IContainer components;
        private Panel pnl_Top;
        private Button btn_Add;
        private Button btn_Delete;
        private Button btn_Edit;
        private Panel pnl_Bottom;
        private Button btn_Close;
        private Panel pnl_Main;
        private ListView lvw_Users;
        private ColumnHeader col_Login;
        private ColumnHeader col_FullName;
        private ColumnHeader col_Position;
        private ColumnHeader col_Email;

        private static readonly ILog Log = LogManager.GetLogger(MethodBase
            .GetCurrentMethod()
            .DeclaringType);

        public void AddRefreshListener(Action listener)
        {
            _refresh += listener;
        }

        public void RemoveRefreshListener(Action listener)
        {
            _refresh -= listener;
        }

        /// <summary>
        /// Only stores dependencies. Users are read later in the Load handler, after the controls
        /// built by InitializeComponent exist.
        /// </summary>
        public UserListForm(IDbConnection connection,
                 User currentUser,
                 Guid managerId,
                 bool checkPermissions)
        {
            InitializeComponent();
            _connection = connection;
            _currentUser = currentUser;
            _managerId = managerId;
            _userAdministration = new UserAdministration(_connection);
            _checkPermissions = checkPermissions;
        }

        /// <summary>
        /// LoadUsers must run before FillUserList, because FillUserList iterates _users, which
        /// stays null until LoadUsers assigns it. Scaling is applied last, after the rows are in
        /// place.
        /// </summary>
        private void OnFormLoad(object sender, EventArgs e)
        {
            btn_Add.Image = ImageResources.LoadIcon("");
            btn_Edit.Image = ImageResources.LoadIcon("");
            btn_Delete.Image = ImageResources.LoadIcon("");
            LoadUsers();
            FillUserList();
            ApplyDpiScaling();
        }

        /// <summary>
        /// Scales the form by the ratio of the screen's horizontal DPI to 96. At 120 DPI the factor
        /// is 1.25; at 96 DPI it is exactly 1, and the method returns without changing anything.
        /// </summary>
        private void ApplyDpiScaling()
        {
            var dpiX = 1F;
            var dpiNormal = 96F;
            using (var g = CreateGraphics())
            {
                dpiX = g.DpiX / dpiNormal;
            }

            if (dpiX == 1)
            {
                return;
            }

            AutoScaleMode = AutoScaleMode.None;
            Scale(new SizeF(dpiX, dpiX));

        }

        /// <summary>
        /// A current user with a non-empty ManagerId sees only that manager's subordinates; an
        /// empty ManagerId lists every user.
        /// </summary>
        private void LoadUsers()
        {
            if (_currentUser.ManagerId != Guid.Empty)
            {
                _users = _userAdministration.GetSubordinates(_currentUser.ManagerId);
            }
            else
            {
                _users = _userAdministration.GetAllUsers();
            }
        }

        /// <summary>
        /// Clears the view and rebuilds it. Each item's text is the login, and subitems 1 to 3 hold
        /// full name, position and email. Every subitem's Tag stores the user's Id as a string,
        /// which SelectedItemMatcher reads back from subitem 1.
        /// </summary>
        private void FillUserList()
        {
            lvw_Users.Items.Clear();
            foreach (var account in _users)
            {
                var item = new ListViewItem
                {
                    Text = account.Login
                };
                item.SubItems.Add(new ListViewItem.ListViewSubItem
                {
                    Text = account.FullName,
                    Tag = account.Id.ToString()
                });
                item.SubItems.Add(new ListViewItem.ListViewSubItem
                {
                    Text = account.Position,
                    Tag = account.Id.ToString()
                });
                item.SubItems.Add(new ListViewItem.ListViewSubItem
                {
                    Text = account.Email,
                    Tag = account.Id.ToString()
                });
                lvw_Users.Items.Add(item);
            }
        }

        private void OnAddClick(object sender, EventArgs e)
        {

            // The role check blocks the action only when permission checking is on; with
            // _checkPermissions false, the dialog opens for anyone.
            if (!UserRoleChecker.HasAccess(_currentUser, UserPermissionKeys.CreateUsers())
                && _checkPermissions)
            {
                MessageBox.Show(UserRoleChecker.GetValidationErrorMessage());
            }
            else
            {
                // A FormOpened event is queued before the dialog is shown; a UserAdded event is
                // queued only after the dialog returns OK.
                ControlPersonCache.GetInstance()
                    .QueueSave(null, null, null, DocumentCode.FormOpened);

                using (var editForm = new UserEditForm(_connection, _currentUser))
                {
                    if (editForm.ShowDialog() == DialogResult.OK)
                    {
                        var restored = editForm.GetEditedUser();
                        // The new user is assigned to the manager this form was created for, not
                        // to the current user's manager.
                        _userAdministration.SetManager(restored, _managerId);

                        ControlPersonCache.GetInstance()
                            .QueueSave(null, null, null, DocumentCode.UserAdded);

                        ReportUploader.GetInstance().Track(
                            Assembly.GetExecutingAssembly().FullName,
                            this.Text,
                            $"Пользователь {restored.Login} успешно добавлен"
                        );
                    }
                }
            }

            // This also runs after the denial message and after a cancelled dialog, so every add
            // click re-queries the list.
            LoadUsers();
            FillUserList();
        }

        private void OnCloseClick(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        private void OnEditClick(object sender, EventArgs e)
        {
            EditSelectedUser();
        }

        /// <summary>
        /// Returns null when nothing is selected, or when no loaded user has the Id stored in the
        /// selected row. MultiSelect is off, so the first selected item is the only one.
        /// </summary>
        private User GetSelectedUser()
        {
            if (lvw_Users.SelectedItems == null || lvw_Users.SelectedItems.Count == 0)
            {
                return null;
            }

            var matcher = new SelectedItemMatcher
            {
                SelectedItem = lvw_Users.SelectedItems[0]
            };
            return _users.FirstOrDefault(matcher.Matches);
        }

        private void OnDeleteClick(object sender, EventArgs e)
        {
            // Unlike add, a denied delete returns at once without reloading the list.
            if (!UserRoleChecker.HasAccess(_currentUser, UserPermissionKeys.DeleteUsers())
                && _checkPermissions)
            {
                MessageBox.Show(UserRoleChecker.GetValidationErrorMessage());
                return;
            }

            try
            {
                var selectedUser = GetSelectedUser();
                // This return, like the one after a refused confirmation, leaves the method before
                // the reload at its end.
                if (selectedUser == null)
                {
                    MessageDisplay.ShowInformation(
                        this,
                        ""
                    );
                    return;
                }

                var answer = MessageBox
                    .Show(
                        string.Format("", selectedUser.Login),
                        "",
                        MessageBoxButtons.YesNo
                    );

                if (answer != DialogResult.Yes)
                {
                    return;
                }

                // On success, the manager is found and DeleteAppointmentPair is called with the
                // deleted user's Id and that manager's Id. A true result shows a warning that
                // names the manager.
                if (_userAdministration.TryDeleteUser(selectedUser))
                {
                    User manager;
                    if (_checkPermissions)
                    {
                        manager = _userAdministration.GetCurrentUser();
                    }
                    else
                    {
                        manager = _userAdministration.GetManager(_managerId);
                    }
                    if (manager != null)
                    {
                        if (AppointmentService
                            .DeleteAppointmentPair(selectedUser.Id,
                                      manager.Id)) {
                            MessageDisplay.ShowWarning(this,
                                 string.Format("", manager.Login));
                        }
                    }
                }

                ControlPersonCache.GetInstance().QueueSave(null, null, null, DocumentCode.UserDeleted);

                ReportUploader.GetInstance().Track(
                    Assembly.GetExecutingAssembly().FullName,
                    this.Text,
                    $"Пользователь {selectedUser.Login} успешно удален"
                );
            }
            catch
            {
                // Any exception from the lookup, the deletion or the tracking is shown as a
                // warning and swallowed, so control still reaches the reload below.
                MessageDisplay.ShowWarning(
                    this,
                    ""
                );
            }

            LoadUsers();
            FillUserList();
        }

        private void OnUserDoubleClick(object sender, EventArgs e)
        {
            EditSelectedUser();
        }

        /// <summary>
        /// Opens the selected user in an editor dialog and does nothing if no user is selected. On
        /// OK the list is reloaded and the outcome is tracked. Any exception is logged and rethrown
        /// to the caller.
        /// </summary>
        private void EditSelectedUser()
        {
            try
            {
                var account = GetSelectedUser();

                if (account == null)
                {
                    return;
                }

                using (var editor = new UserEditForm(_connection, _currentUser, account, false))
                {
                    try
                    {
                        // RaiseRefresh is attached only while this dialog is open. The finally
                        // block detaches it whether ShowDialog returns normally or throws.
                        editor.AddCloseHandler(RaiseRefresh);
                        
                        if (editor.ShowDialog()
                            == DialogResult.OK)
                        {
                            _userAdministration.DeleteUser(editor.GetEditedUser());

                            LoadUsers();
                            FillUserList();

                            ReportUploader.GetInstance().Track(
                                Assembly.GetExecutingAssembly().FullName,
                                this.Text,
                                $"Пользователь {editor.GetEditedUser().Login} успешно зарегистрирован в базе"
                            );
                        }
                    }
                    finally
                    {
                        editor.RemoveCloseHandler(RaiseRefresh);
                    }
                }
            }
            catch (Exception ex)
            {
                Log.ErrorFormat(
                    "Ошибка при попытке сохранить пользователя в базу данных",
                    ex
                );
                throw;
            }
        }

        private void RaiseRefresh()
        {
            _refresh?.Invoke();
        }

        /// <summary>
        /// The delete button is disabled only when permission checking is off and the selection is
        /// the admin login or the current user. In every other case, including no selection, it is
        /// enabled.
        /// </summary>
        private void OnSelectionChanged(object sender, EventArgs e)
        {
            var selectedUser = GetSelectedUser();
            if (selectedUser != null)
            {
                if (selectedUser.Login.Equals("admin")
                    || _currentUser.Id == selectedUser.Id)
                {
                    if (!_checkPermissions)
                    {
                        btn_Delete.Enabled = false;
                        return;
                    }
                }
            }

            btn_Delete.Enabled = true;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Controls are added in the order main, bottom, top. Docking is laid out starting from the
        /// last-added control, so the top and bottom panels claim their edges first and the list
        /// fills the remaining 800 by 376 area.
        /// </summary>
        private void InitializeComponent()
        {
            var resources = new ComponentResourceManager(typeof(UserListForm));
            pnl_Top = new Panel();
            btn_Delete = new Button();
            btn_Edit = new Button();
            btn_Add = new Button();
            pnl_Bottom = new Panel();
            btn_Close = new Button();
            pnl_Main = new Panel();
            lvw_Users = new ListView();
            col_Login = new ColumnHeader();
            col_FullName = new ColumnHeader();
            col_Position = new ColumnHeader();
            col_Email = new ColumnHeader();
            pnl_Top.SuspendLayout();
            pnl_Bottom.SuspendLayout();
            pnl_Main.SuspendLayout();
            SuspendLayout();

            pnl_Top.Controls.Add(btn_Delete);
            pnl_Top.Controls.Add(btn_Edit);
            pnl_Top.Controls.Add(btn_Add);
            pnl_Top.Dock = DockStyle.Top;
            pnl_Top.Location = new Point(0, 0);
            pnl_Top.Name = "pnl_Top";
            pnl_Top.Size = new Size(800, 40);
            pnl_Top.TabIndex = 0;

            btn_Delete.FlatStyle = FlatStyle.Flat;
            btn_Delete.ForeColor = SystemColors.Control;
            btn_Delete.Location = new Point(59, 8);
            btn_Delete.Name = "btn_Delete";
            btn_Delete.Size = new Size(23, 23);
            btn_Delete.TabIndex = 2;
            btn_Delete.UseVisualStyleBackColor = true;
            btn_Delete.Click += OnDeleteClick;

            btn_Edit.FlatStyle = FlatStyle.Flat;
            btn_Edit.ForeColor = SystemColors.Control;
            btn_Edit.Location = new Point(34, 8);
            btn_Edit.Name = "btn_Edit";
            btn_Edit.Size = new Size(23, 23);
            btn_Edit.TabIndex = 1;
            btn_Edit.UseVisualStyleBackColor = true;
            btn_Edit.Click += OnEditClick;

            btn_Add.FlatStyle = FlatStyle.Flat;
            btn_Add.ForeColor = SystemColors.Control;
            btn_Add.Location = new Point(9, 8);
            btn_Add.Name = "btn_Add";
            btn_Add.Size = new Size(23, 23);
            btn_Add.TabIndex = 0;
            btn_Add.UseVisualStyleBackColor = true;
            btn_Add.Click += OnAddClick;

            pnl_Bottom.Controls.Add(btn_Close);
            pnl_Bottom.Dock = DockStyle.Bottom;
            pnl_Bottom.Location = new Point(0, 416);
            pnl_Bottom.Name = "pnl_Bottom";
            pnl_Bottom.Size = new Size(800, 34);
            pnl_Bottom.TabIndex = 1;

            btn_Close.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btn_Close.Location = new Point(693, 5);
            btn_Close.Name = "btn_Close";
            btn_Close.Size = new Size(100, 23);
            btn_Close.TabIndex = 0;
            btn_Close.Text = "";
            btn_Close.UseVisualStyleBackColor = true;
            btn_Close.Click += OnCloseClick;

            pnl_Main.Controls.Add(lvw_Users);
            pnl_Main.Dock = DockStyle.Fill;
            pnl_Main.Location = new Point(0, 40);
            pnl_Main.Name = "pnl_Main";
            pnl_Main.Size = new Size(800, 376);
            pnl_Main.TabIndex = 2;

            lvw_Users.Columns.AddRange(new[] { col_Login, col_FullName, col_Position, col_Email });
            lvw_Users.Dock = DockStyle.Fill;
            lvw_Users.Font = new Font("", 13F, FontStyle.Regular, GraphicsUnit.Point, 204);
            lvw_Users.FullRowSelect = true;
            lvw_Users.GridLines = true;
            lvw_Users.HideSelection = false;
            lvw_Users.Location = new Point(0, 0);
            lvw_Users.MultiSelect = false;
            lvw_Users.Name = "lvw_Users";
            lvw_Users.ShowGroups = false;
            lvw_Users.Size = new Size(800, 376);
            lvw_Users.TabIndex = 1;
            lvw_Users.UseCompatibleStateImageBehavior = false;
            lvw_Users.View = View.Details;
            lvw_Users.SelectedIndexChanged += OnSelectionChanged;
            lvw_Users.DoubleClick += OnUserDoubleClick;

            col_Login.Text = "";
            col_Login.Width = 150;
            col_FullName.Text = "";
            col_FullName.Width = 306;
            col_Position.Text = "";
            col_Position.Width = 150;
            col_Email.Text = "";
            col_Email.Width = 160;

            AcceptButton = btn_Close;
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(800, 450);
            Controls.Add(pnl_Main);
            Controls.Add(pnl_Bottom);
            Controls.Add(pnl_Top);
            Font = new Font("", 8.25F, FontStyle.Regular, GraphicsUnit.Point, 204);
            Icon = (Icon)resources.GetObject("$this.Icon");
            Name = "UserListForm";
            StartPosition = FormStartPosition.CenterParent;
            Text = "";
            Load += OnFormLoad;
            pnl_Top.ResumeLayout(false);
            pnl_Bottom.ResumeLayout(false);
            pnl_Main.ResumeLayout(false);
            ResumeLayout(false);
        }

        private sealed class SelectedItemMatcher
        {
            public ListViewItem SelectedItem;

            /// <summary>
            /// Compares the user's Id with the Guid parsed from the Tag of subitem 1 in the
            /// selected row. The Guid constructor throws if that Tag is missing or is not a Guid
            /// string.
            /// </summary>
            internal bool Matches(User user)
            {
                return user.Id == new Guid((string)SelectedItem.SubItems[1].Tag);
            }
        }
    }
}
