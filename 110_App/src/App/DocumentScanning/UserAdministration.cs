/*
 * Gives the user-administration forms one entry point for reading and changing users, their roles
 * and project groups over a shared connection. Most methods build a fresh UserService,
 * ProjectGroupService or ProjectGroupRoleService and call it once. On any exception they show an
 * error dialog and return a fallback, which differs by method: null, an empty list, false, or the
 * user's previously held roles. FetchUserRoles and GetAllUserRoles have no handler, so their
 * exceptions reach the caller. Listeners added through AddRefreshHandler run whenever an open
 * project-group form reports a refresh.
 */
using System;
using System.Collections.Generic;
using System.Data;
using GARTARO.Domain;
using System.Linq;
using System.Windows.Forms;
using log4net;
using AmaCore;
using Dialogs;
using App.Resources;

namespace App.DocumentScanning
{
    /// <summary>
    /// Сервис пользователей
    /// </summary>
    public class UserAdministration
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(UserAdministration));
        /// <summary>
        /// Multicast delegate that stays null while no handler is registered; RaiseRefresh checks
        /// for null before invoking it.
        /// </summary>
        private Action refreshHandlers;
        private readonly IDbConnection connection;

        /// <summary>
        /// Конструктор
        /// </summary>
        public UserAdministration(IDbConnection conn)
        {
            connection = conn;
        }

        /// <summary>
        /// Добавление события
        /// </summary>
        public void AddRefreshHandler(Action handler)
        {
            // Handlers are combined into the delegate. Adding the same handler twice makes it run
            // twice, and each RemoveRefreshHandler call removes one occurrence.
            refreshHandlers += handler;
        }

        /// <summary>
        /// Удаление события
        /// </summary>
        public void RemoveRefreshHandler(Action handler)
        {
            refreshHandlers -= handler;
        }

        /// <summary>
        /// Открытие формы проектной группы
        /// </summary>
        public void EditUser(User user)
        {
            using (ProjectGroupForm form = new ProjectGroupForm(connection, user))
            {
                try
                {
                    // The form is subscribed only for the modal session and unsubscribed in
                    // finally. This means the form holds no link to this instance after closing,
                    // even if ShowDialog throws.
                    form.SubscribeRefresh(RaiseRefresh);
                    form.ShowDialog();
                }
                finally
                {
                    form.UnsubscribeRefresh(RaiseRefresh);
                }
            }
        }

        /// <summary>
        /// Событие обновления информации о пользователях
        /// </summary>
        private void RaiseRefresh()
        {
            if (refreshHandlers != null)
                refreshHandlers();
        }

        public void ShowAdminDialog()
        {
            using (AboutDialog dialog = new AboutDialog())
            {
                dialog.ShowDialog();
            }
        }

        /// <summary>
        /// Создание редактора пользователя
        /// </summary>
        public void AddUser(User frozenUser)
        {
            using (UserEditForm frmUserEditor = new UserEditForm(connection, null, frozenUser, true))
            {
                // Nothing is saved unless the dialog closes with OK. A failed save shows an error
                // dialog and is not reported back to the caller.
                if (frmUserEditor.ShowDialog() == DialogResult.OK)
                {
                    try
                    {
                        UserService dbService = new UserService(connection);
                        dbService.UpdateUser(frmUserEditor.GetEditedUser());
                    }
                    catch (Exception e)
                    {
                        MessageDisplay.ShowExceptionDialog(StringTable.CJQ(), e, null);
                    }
                }
            }
        }

        public void ReviewUser(User frozenUser)
        {
        }

        public void SetManager(User user, Guid managerId)
        {
            try
            {
                UserService service = new UserService(connection);
                // An empty managerId keeps the user's existing ManagerId.
                if (managerId != Guid.Empty)
                {
                    user.ManagerId = managerId;
                }
                // The user, with its ManagerId possibly changed, is handed to CreateUser; failures
                // are reported by dialog only.
                service.CreateUser(user);
            }
            catch (Exception e)
            {
                MessageDisplay.ShowExceptionDialog(StringTable.CJq(), e, null);
            }
        }

        public User GetUserById(Guid userId)
        {
            try
            {
                UserService dbService = new UserService(connection);
                return dbService.GetUserWithRoles(userId);
            }
            catch (Exception e)
            {
                MessageDisplay.ShowExceptionDialog(StringTable.CJR(), e, null);
                return null;
            }
        }

        public IList<User> GetAllUsers()
        {
            // Returning an empty list on failure lets callers enumerate the result without a null
            // check.
            try
            {
                UserService dbService = new UserService(connection);
                return dbService.GetAllUsers();
            }
            catch (Exception e)
            {
                MessageDisplay.ShowExceptionDialog(StringTable.CJr(), e, null);
                return new List<User>();
            }
        }

        public IList<User> GetSubordinates(Guid userId)
        {
            try
            {
                UserService dbService = new UserService(connection);
                return dbService.GetGroupMembers(userId);
            }
            catch (Exception e)
            {
                MessageDisplay.ShowExceptionDialog(StringTable.CJS(), e, null);
                return new List<User>();
            }
        }
        
        /// <summary>
        /// Получить пользователя по умолчанию
        /// </summary>
        public User GetCurrentUser()
        {
            try
            {
                // GetAllUsers already turns failures into an empty list. A database error here
                // therefore ends in the "no user found" exception and a null result.
                IList<User> list = GetAllUsers();

                // The preferred user id comes from the string table. If that user is absent, the
                // first user with AccessLevel.Level1 is taken. If there is none, an exception is
                // raised, caught below, reported, and null is returned; a malformed id string also
                // ends in the catch.
                Guid userId = Guid.Parse(StringTable.CJs());
                User user = list.FirstOrDefault(p => p.Id == userId);
                if (user == null)
                    user = list.FirstOrDefault(p => p.AccessLevel == AccessLevel.Level1);
                if (user == null)
                    throw new Exception(StringTable.CJT());
                return user;
            }
            catch(Exception e)
            {
                MessageDisplay.ShowExceptionDialog(StringTable.CJt(), e, null);
            }
            return null;
        }

        public User GetManager(Guid userId)
        {
            try
            {
                // Returns the first member listed by GetSubordinates whose ManagerId equals the
                // given id, or null when none matches. GetSubordinates handles its own errors and
                // returns an empty list.
                User ret = GetSubordinates(userId).FirstOrDefault(p => p.ManagerId == userId);
                return ret;
            }
            catch (Exception e)
            {
                MessageDisplay.ShowExceptionDialog(StringTable.CJU(), e, null);
            }
            return null;
        }

        public void DeleteUser(User user)
        {
            try
            {
                UserService service = new UserService(connection);
                // Errors are shown by dialog and not rethrown, so callers cannot tell whether the
                // call succeeded.
                service.UpdateUserDetails(user);
            }
            catch (Exception e)
            {
                MessageDisplay.ShowExceptionDialog(StringTable.CJu(), e, null);
            }
        }

        public bool TryDeleteUser(User user)
        {
            try
            {
                UserService service = new UserService(connection);

                ProjectGroupRoleService roleService = new ProjectGroupRoleService(connection);

                // The freshly read roles are stored on the passed user object as a side effect.
                user.UserRoles = roleService.GetUserRolesByUser(user.Id);
                if (user.UserRoles != null)
                {
                    // Deletion is refused when the user holds a Level1 role and group 1 has
                    // exactly one user, so the last such user cannot be removed. A null role list
                    // skips this check.
                    if (user.UserRoles.Any(p => p.Role.AccessLevel == AccessLevel.Level1) && roleService.GetUsersByGroup(1).Count == 1)
                    {
                        MessageDisplay.ShowWarning(null, StringTable.CJV());
                        return false;
                    }
                }

                service.DeleteUser(user);
                return true;
            }
            catch (Exception e)
            {
                MessageDisplay.ShowExceptionDialog(StringTable.CJv(), e, null);
                return false;
            }
        }

        public void SaveProjectGroup(ProjectGroup projectGroup, User user)
        {
            try
            {
                ProjectGroupService service = new ProjectGroupService(connection);
                // Only the group's Title and Description are passed to CreateGroupWithRoles.
                service.CreateGroupWithRoles(projectGroup.Title, projectGroup.Description);
            }
            catch (Exception e)
            {
                MessageDisplay.ShowExceptionDialog(StringTable.CJW(), e, null);
            }
        }

        public IList<ProjectGroup> GetProjectGroupsForUser(User user, int accessLevel)
        {
            try
            {
                ProjectGroupService groupService = new ProjectGroupService(connection);
                return groupService.GetGroupsForUser(user, accessLevel);
            }
            catch (Exception e)
            {
                MessageDisplay.ShowExceptionDialog(StringTable.CJw(), e, null);
            }

            // A failure yields null rather than an empty list, unlike the user queries above.
            return null;
        }

        public IList<Guid> SaveProjectGroupList(IList<ProjectGroup> daterms)
        {
            try
            {
                ProjectGroupService dbService = new ProjectGroupService(connection);
                // Returns the AddGroups result, or null after a failure dialog.
                return dbService.AddGroups(daterms);
            }
            catch (Exception e)
            {
                MessageDisplay.ShowExceptionDialog(StringTable.CJX(), e, null);
            }

            return null;
        }

        public void UpdateProjectGroup(Guid projectGroupId, ProjectGroup projectGroup)
        {
            try
            {
                ProjectGroupService dbService = new ProjectGroupService(connection);
                // The group to modify is identified by the separate projectGroupId argument, not
                // by projectGroup.Id.
                dbService.ModifyGroup(projectGroupId, projectGroup);

            }
            catch (Exception e)
            {
                MessageDisplay.ShowExceptionDialog(StringTable.CJx(), e, null);
            }
        }

        public void DeleteProjectGroup(ProjectGroup projectGroup)
        {
            try
            {
                ProjectGroupService service = new ProjectGroupService(connection);
                service.DeleteGroup(projectGroup);
            }
            catch (Exception e)
            {
                MessageDisplay.ShowExceptionDialog(StringTable.CJY(), e, null);
            }
        }


        public IList<ProjectGroupUserRole> GetUserRoles(User user)
        {
            try
            {
                ProjectGroupRoleService pService = new ProjectGroupRoleService(connection);
                return pService.GetUserRolesByUser(user.Id);
            }
            catch (Exception e)
            {
                MessageDisplay.ShowExceptionDialog(StringTable.CJy(), e, null);
            }

            // On failure, the roles already attached to the user are returned, which may be null.
            return user.UserRoles;
        }

        public IList<ProjectGroupUserRole> FetchUserRoles(User user)
        {
            ProjectGroupRoleService service = new ProjectGroupRoleService(connection);
            // Unlike GetUserRoles, this method does not catch errors.
            return service.GetUserRolesByUser(user.Id);
        }

        public IList<ProjectGroupUserRole> GetAllUserRoles()
        {
            ProjectGroupRoleService service = new ProjectGroupRoleService(connection);
            return service.BuildDefaultUserRoles();
        }

        public void AssignUserRole(User user, ProjectGroup projectGroup, Role role)
        {
            try
            {
                ProjectGroupRoleService service = new ProjectGroupRoleService(connection);
                // Only the three ids are passed. A null user, group or role throws
                // NullReferenceException, which the catch turns into an error dialog.
                service.UpdateUserRole(user.Id, projectGroup.Id, role.Id);
            }
            catch (Exception e)
            {
                MessageDisplay.ShowExceptionDialog(StringTable.CJZ(), e, null);
            }
        }

    }
}
