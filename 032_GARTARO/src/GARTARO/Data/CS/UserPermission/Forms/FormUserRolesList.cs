using GARTARO.Common.CS;
using GARTARO.Domain;
using GARTARO.UserPermission;
using OBVEVO.Common;
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace GARTARO.Data.CS.UserPermission.Forms
{
    /// <summary> 
    /// Описывает форму со списком уровней доступа выбранного пользователя.
    /// </summary>
    public partial class FormUserRolesList : Form
    {
        /// <summary>
        /// Класс для логгирования приложения.
        /// </summary>
        private static readonly log4net.ILog m_Log = log4net.LogManager.GetLogger(typeof(FormUserRolesList));

        /// <summary>
        /// Подключение к БД.
        /// </summary>
        private readonly IDbConnection m_Conn;

        /// <summary>
        /// Текущий пользователь.
        /// </summary>
        private readonly User m_CurrentUser;

        /// <summary>
        /// Выбранный пользователь.
        /// </summary>
        private readonly User m_SelectedUser;

        //especial for creating users
        private readonly bool m_IsNew;

        //readonly
        private readonly bool m_IsProfileView;

        /// <summary>
        /// Список уровней доступа пользователей.
        /// </summary>
        private IList<ProjectGroupUserRole> m_UserRoles;

        /// <summary>
        /// Контроллер, управляющий безопасностью.
        /// </summary>
        private readonly UserPermissionController m_Controller;

        /// <summary>
        /// Возвращает список уровней доступа для выбранного пользователя.
        /// </summary>
        public IList<ProjectGroupUserRole> SelectedUserRoles => m_UserRoles;

        /// <summary>
        /// Raised only after a role change has been written to the database for an existing user.
        /// It is not raised for a new user, whose changes stay in memory.
        /// </summary>
        public event Action ChangedUserRoleProjectGroups;

        /// <summary>
        /// Начинает описывать <see cref="FormUserRolesList"/>.
        /// </summary>
        public FormUserRolesList()
        {
            // Leaves the connection, both users and the controller unset, so the Load handler
            // needs the other constructor.
            InitializeComponent();
        }

        /// <summary>
        /// Начинает описывать <see cref="FormUserRolesList"/>.
        /// </summary>
        /// <param name="conn">Подключение к БД.</param>
        /// <param name="currentUser">Текущий пользователь.</param>
        /// <param name="selectedUser">Выбранный пользователь.</param>
        public FormUserRolesList(IDbConnection conn, User currentUser, User selectedUser, bool isNew, bool isProfileView)
        {
            InitializeComponent();
            m_CurrentUser = currentUser;
            m_SelectedUser = selectedUser;

            m_IsNew = isNew;
            m_IsProfileView = isProfileView;

            // The controller built below works over this same connection.
            m_Conn = conn;

            // Инициализируем контроллер.
            m_Controller = new UserPermissionController(m_Conn);
        }

        /// <summary>
        /// Загружает уровни доступа выбранного пользователя и 
        /// корректирует размер окна под разрешение экрана.
        /// </summary>
        private void FormUserRolesList_Load(object sender, EventArgs e)
        {
            // Загружаем уровни доступа для выбранного пользователя.
            LoadUserRoles();

            // Заполняем форму данными.
            LoadDataOnForm();

            // Correct form size depending on screen dpi
            this.CorrectSizeForScreenDpi();
        }

        /// <summary>
        /// Масштабирует форму в соответствии с разрешением экрана.
        /// </summary>
        private void CorrectSizeForScreenDpi()
        {
            // Worked example: a screen at 144 dpi gives a scale of 144 / 96 = 1.5, so every
            // control is enlarged by half.
            var scale = 1f;
            var defaultDpi = 96f;
            using (var graphics = CreateGraphics())
            {
                scale = graphics.DpiX / defaultDpi;
            }

            // At the default 96 dpi the designer layout is used unchanged.
            if (scale == 1f)
            {
                return;
            }

            // Automatic scaling is switched off before the manual Scale call, so the form is not
            // scaled twice.
            AutoScaleMode = AutoScaleMode.None;
            Scale(new SizeF(scale, scale));
        }

        /// <summary>
        /// Загружает уровни доступа для выбранного пользователя
        /// </summary>
        private void LoadUserRoles()
        {
            // A new user has no rows in the database yet. The initial set of group roles is
            // fetched once and then kept, so role edits made in memory survive the reload at the
            // end of ChangeUserRole.
            if (m_IsNew)
            {
                if (m_UserRoles == null || m_UserRoles.Count == 0)
                {
                    m_UserRoles = m_Controller.GetInitialProjectGroupRoles();
                }
            }
            else
            {
                // For an existing user the roles are re-read on every call, so the list shows what
                // the database holds after an update.
                m_UserRoles = m_Controller.GetProjectGroupRoles(m_SelectedUser);
            }
        }

        /// <summary>
        /// Заполняет поля формы данными.
        /// </summary>
        private void LoadDataOnForm()
        {
            // Falls back to the login when the full name is null or empty.
            if (string.IsNullOrEmpty(m_SelectedUser.FullName))
            {
                lblUserFullName.Text = m_SelectedUser.Login;
            }
            else
            {
                lblUserFullName.Text = m_SelectedUser.FullName;
            }

            lvUserRoleList.Items.Clear();
            // Each row's Tag holds the group id, and ChangeUserRole finds the role again by that
            // id. An empty role list leaves the view empty.
            foreach (var item in m_UserRoles)
            {
                var li = new ListViewItem
                {
                    Text = item.ProjectGroup.Title,
                    Tag = item.ProjectGroup.Id
                };
                li.SubItems.Add(new ListViewItem.ListViewSubItem
                {
                    Text = item.Role.Title.ToString()
                });
                li.SubItems.Add(new ListViewItem.ListViewSubItem
                {
                    Text = item.Role.Title.ToString()
                });
                lvUserRoleList.Items.Add(li);
            }
        }

        /// <summary>
        /// Изменить уровень доступа выбранного пользователя.
        /// </summary>
        private void btnChangeUserRole_Click(object sender, EventArgs e)
        {
            // In profile view the dialog is read-only, so changes are ignored.
            if (!m_IsProfileView)
            {
                ChangeUserRole();
            }
        }

        /// <summary>
        /// Изменяет уровень доступа выбранного пользователя в выбранной рабочей группе.
        /// </summary>
        private void ChangeUserRole()
        {
            try
            {
                // Выбранная группа проектов.
                if (lvUserRoleList.SelectedItems == null || lvUserRoleList.SelectedItems.Count == 0)
                {
                    // Nothing is selected, so there is nothing to change.
                    return;
                }

                var listviewitem = lvUserRoleList.SelectedItems[0];
                // This cast relies on Tag having been set to an int id in LoadDataOnForm.
                var projectGroupId = (int)listviewitem.Tag;
                var userRole = m_UserRoles.FirstOrDefault(g => g.ProjectGroup.Id == projectGroupId);
                var selectedProjectGroup = userRole.ProjectGroup;

                // Проверяем полномочия пользователя.
                if (!PermissionChecker.IsOperationAvailable(m_CurrentUser, selectedProjectGroup, AppCommands.UserRole.ChangeUserRole))
                {
                    Alert.Warning(this, PermissionChecker.NotEnoughAccessLevel());
                    return;
                }

                using (var frmChange = new FormChangeUserProjectGroup(m_Conn,
                    m_CurrentUser,
                    m_SelectedUser,
                    userRole))
                {
                    // Показываем окно изменения уровня доступа для пользователя.
                    if (frmChange.ShowDialog() == DialogResult.OK)
                    {
                        // Выбранный уровень доступа.
                        var selectedUserRole = frmChange.SelectedRole;

                        //
                        // Обновляем информацию о роли пользователя.
                        //
                        if (!m_IsNew)
                        {
                            // An existing user's change is written to the database at once; the
                            // reload below then shows it.
                            m_Controller.UpdateProjectGroupUserRole(m_SelectedUser, userRole.ProjectGroup, selectedUserRole);
                          
                            if (ChangedUserRoleProjectGroups != null)
                            {
                                ChangedUserRoleProjectGroups();
                            }
                        }
                        else
                        {
                            // A new user's change only alters the in-memory list, which callers
                            // read through SelectedUserRoles.
                            m_UserRoles.FirstOrDefault(x => x.ProjectGroup.Id == projectGroupId).Role = selectedUserRole;
                        }
                    }
                }

            }
            catch
            {
                // Any failure, including database errors, ends in this one generic message, and
                // the exception is not logged.
                MessageBox.Show("Ошибка при изменении роли пользователя в группе");
            }

            // The reload runs after success, cancel or error alike, so the list always matches the
            // current data.
            LoadUserRoles();
            LoadDataOnForm();
        }

        /// <summary>
        /// Закрыть форму.
        /// </summary>
        private void btnClose_Click(object sender, EventArgs e)
        {
            // Closing always reports OK, whether or not anything was changed.
            DialogResult = DialogResult.OK;
            Close();
        }

        /// <summary>
        /// Вызывает метод <see cref="ChangeUserRole"/> при двойном щелчке по элементу управления <see cref="lvUserRoleList"/>.
        /// </summary>
        private void lvUserRoleList_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            // A double-click acts only when a row is selected.
            if (lvUserRoleList.SelectedItems != null && lvUserRoleList.SelectedItems.Count > 0)
            {
                if (!m_IsProfileView)
                {
                    ChangeUserRole();
                }
            }
        }
    }
}
