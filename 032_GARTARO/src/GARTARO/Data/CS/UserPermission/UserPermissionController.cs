/*
 * Serves as the entry point for user and project-group administration, opening the related dialogs
 * and wrapping the user, role and project-group services around one shared database connection.
 * Most methods build a fresh service object per call and forward to it. On failure they show an
 * error alert and return a fallback (null, an empty list or false) instead of throwing, so callers
 * must check results. GetSuperUser and GetManagerUser build on GetUserList, and DeleteUser
 * consults role data before deleting. The ProjectGroupAdded event relays the same event from the
 * project group list dialog.
 */
using OBVEVO.Common;
using log4net;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using GARTARO.Data.CS.UserPermission.Forms;
using AccountCreation;
using App.DataExchange;
using DataAccess;

namespace GARTARO.Data.CS.UserPermission
{
    public class UserPermissionController
    {
        /// <summary>
        /// Passed to every service created here. The controller neither opens nor disposes it.
        /// </summary>
        private readonly IDbConnection _connection;
        private static readonly ILog Log = LogManager.GetLogger(typeof (UserPermissionController));

        /// <summary>
        /// Raised whenever an open project group list dialog reports that a group was added.
        /// </summary>
        public event Action ProjectGroupAdded;
        
        public UserPermissionController(IDbConnection conn)
        {
            _connection = conn;
        }

        public void ShowProjectGroupList(GARTARO.Domain.User user)
        {
            // The handler is detached in finally, so the disposed form keeps no reference to this
            // controller even if ShowDialog throws.
            using (var form = new FormProjectGroupList(_connection, user))
            {
                try
                {
                    form.ProjectGroupAdded += OnProjectGroupAdded;
                    form.ShowDialog();
                }
                finally
                {
                    form.ProjectGroupAdded -= OnProjectGroupAdded;
                }
            }
        }

        private void OnProjectGroupAdded()
        {
            // The null check covers the case where nobody has subscribed to the controller's
            // event.
            if (ProjectGroupAdded != null)
            {
                ProjectGroupAdded();
            }
        }

        public void ShowRoleHelp()
        {
            using (FormRolesHelp form = new FormRolesHelp())
            {
                form.ShowDialog();
            }
        }

        public void ShowUserProfile(GARTARO.Domain.User user)
        {
            using (var form = new FormUserPropsEnterprise(_connection, null, user, true))
            {
                // The profile is saved only when the dialog returns OK, using the form's
                // SelectedUser. A save failure is shown as an alert and not rethrown.
                if (form.ShowDialog() == DialogResult.OK)
                {
                    try
                    {
                        var userDAO = new UserService(_connection);
                        userDAO.UpdateUserProfile(form.SelectedUser);
                    }
                    catch (Exception ex)
                    {
                        Alert.Error("Произошла ошибка при обновлении профиля пользователя", ex);
                    }
                }
            }
        }

        public void ShowUserList(GARTARO.Domain.User user)
        {

        }

        public void CreateUser(GARTARO.Domain.User user, Guid managerId)
        {
            try
            {
                var userDAO = new UserService(_connection);
                // Guid.Empty means no manager is given, so the user's existing ManagerId is kept
                // as it is.
                if (managerId != Guid.Empty)
                {
                    user.ManagerId = managerId;
                }
                userDAO.CreateUser(user);
            }
            catch (Exception ex)
            {
                Alert.Error("Произошла ошибка при создании нового пользователя", ex);
            }
        }

        public GARTARO.Domain.User GetUserById(Guid userId)
        {
            try
            {
                var userDAO = new UserService(_connection);
                return userDAO.GetUserById(userId);
            }
            catch (Exception ex)
            {
                Alert.Error("Произошла ошибка при получении данных пользователя", ex);
            }
            // Reached only after an error alert, so a null from this path means the lookup failed.
            return null;
        }
        public IList<GARTARO.Domain.User> GetUserList()
        {
            try
            {
                var userDAO = new UserService(_connection);
                return userDAO.GetAllUsers();
            }
            catch (Exception ex)
            {
                Alert.Error("Произошла ошибка при получении списка пользователей", ex);
            }
            // Returning an empty list on failure lets callers such as GetSuperUser and
            // GetManagerUser search it without a null check.
            return new List<GARTARO.Domain.User>();
        }

        public IList<GARTARO.Domain.User> GetUserList(Guid managerId)
        {
            try
            {
                var userDAO = new UserService(_connection);
                return userDAO.GetUsersByArbitrationManager(managerId);
            }
            catch (Exception ex)
            {
                Alert.Error("Произошла ошибка при получении списка пользователей связанных с арбитражным управляющим", ex);
            }
            return new List<GARTARO.Domain.User>();
        }

        public GARTARO.Domain.User GetSuperUser()
        {
            try
            {
                // If loading fails, GetUserList has already alerted and returned an empty list.
                // Both lookups then miss, the exception below is thrown and caught here, and a
                // second alert is shown before null is returned.
                var userList = GetUserList();
                // A user with this fixed Id wins. Otherwise the first user in list order with
                // AccessLevel 1 is taken.
                var user =
                    userList.FirstOrDefault(u => u.Id == Guid.Parse("00002710-0000-0000-0000-000000000000")) ??
                    userList.FirstOrDefault(u => u.AccessLevel == 1);
                if (user == null)
                {
                    throw new Exception("Нет суперпользователей в БД");
                }
                return user;
            }
            catch (Exception ex)
            {
                Alert.Error("Произошла ошибка при получении суперпользователя", ex);
            }
            return null;
        }

        public GARTARO.Domain.User GetManagerUser(Guid managerId)
        {
            try
            {
                // Filters the service's result again by ManagerId and takes the first match. An
                // empty list, including one returned after a failed load, gives null.
                return GetUserList(managerId).FirstOrDefault(u=> u.ManagerId == managerId);
            }
            catch (Exception ex)
            {
                Alert.Error("Произошла ошибка при получении пользователя, связанного с АУ", ex);
            }
            return null;
        }

        public void UpdateUser(GARTARO.Domain.User user)
        {
            try
            {
                var userDAO = new UserService(_connection);
                userDAO.UpdateUserData(user);
            }
            catch (Exception ex)
            {
                Alert.Error("Произошла ошибка при обновлении данных пользователя", ex);
            }
        }

        public bool DeleteUser(GARTARO.Domain.User user)
        {
            try
            {
                var userDAO = new UserService(_connection);

                // The role query below overwrites the passed user's UserRoles, so the caller's
                // object changes even when deletion is refused.
                var userRoleDAO = new UserRoleService(_connection);
                //находим все роли, связанные с данным пользователем
                user.UserRoles = userRoleDAO.GetUserProjectGroupRoles(user.Id);
                if (user.UserRoles != null)
                {
                    //если удаляемый пользователь суперпользователь
                    if (user.UserRoles.Any(role => role.Role.AccessLevel == 1))
                    {
                        //определяем, сколько всего суперпользователей
                        int superUserCount = userRoleDAO.GetUsersByAccessLevel(1).Count;

                        //если количество суперпользователей == 1, то не даем удалить суперпользователя
                        if (superUserCount == 1)
                        {
                            Alert.Warning(null, "Нельзя удалить последнего (единственного) пользователя с уровнем доступа \"Суперпользователь\".\r\n\r\nЕсли вам необходимо удалить данного \"Суперпользователя\", создайте дополнительного пользователя с уровнем доступа \"Суперпользователь\", после чего появится возможность удалить старого");
                            // For example, with superUserCount 1 the method returns false without
                            // deleting. With 2 it falls through to DeleteUser.
                            return false;
                        }
                    }
                }
                // Users with no superuser role, or whose role list came back null, reach this line
                // directly.
                userDAO.DeleteUser(user);
                return true;
            }
            catch (Exception ex)
            {
                Alert.Error("Произошла ошибка при удалении пользователя", ex);
                // false covers both a refused delete and a failed one; only a completed delete
                // returns true.
                return false;
            }

        }

        public void CreateProjectGroup(GARTARO.Domain.ProjectGroup pgr, GARTARO.Domain.User user)
        {
            try
            {
                var pgrDAO = new ProjectGroupService(_connection);
                // Only the group's Title and Description are forwarded to the service call.
                pgrDAO.AssignUserAccessLevels(pgr.Title, pgr.Description);
            }
            catch (Exception ex)
            {
                Alert.Error("Произошла ошибка при создании новой рабочей группы", ex);
            }
        }

        public IList<GARTARO.Domain.ProjectGroup> GetAvailableProjectGroup(GARTARO.Domain.User user, int minAccessLevel)
        {
            try
            {
                var pgrDAO = new ProjectGroupService(_connection);
                var result = pgrDAO.GetAvailableProjectGroups(user, minAccessLevel);

                return result;
            }
            catch (Exception ex)
            {
                Alert.Error("Произошла ошибка при получении списка доступных пользователю рабочих групп", ex);
            }
            // Here null, not an empty list, signals failure, unlike GetUserList, so callers must
            // check for it.
            return null;
        }

        public IList<Guid> GetAvailableProceduresIdByProjectGroupList(IList<GARTARO.Domain.ProjectGroup> projectGroups)
        {
            try
            {
                var pgrDAO = new ProjectGroupService(_connection);
                var result = pgrDAO.GetProcedureIds(projectGroups);

                return result;
            }
            catch (Exception ex)
            {
                Alert.Error("Произошла ошибка при получении списка доступных пользователю процедур", ex);
            }
            return null;
        }

        public void SetProjectGroupForManProcId(Guid manProcId, GARTARO.Domain.ProjectGroup pgr)
        {
            try
            {
                var pgrDAO = new ProjectGroupService(_connection);
                // Errors are only alerted, so the caller gets no signal that the procedure's group
                // was not changed.
                pgrDAO.UpdateProjectGroupById(manProcId, pgr);
            }
            catch (Exception ex)
            {
                Alert.Error("Произошла ошибка при изменении рабочей группы для процедуры", ex);
            }
        }

        public void DeleteProjectGroup(GARTARO.Domain.ProjectGroup pgr)
        {
            try
            {
                var pgrDAO = new ProjectGroupService(_connection);
                pgrDAO.DeleteProjectGroup(pgr);
            }
            catch (Exception ex)
            {
                Alert.Error("Произошла ошибка при удалении рабочей группы", ex);
            }
        }

        public IList<GARTARO.Domain.ProjectGroupUserRole> GetProjectGroupRoles(GARTARO.Domain.User user)
        {
            try
            {
                var pgrUserRoleDAO = new UserRoleService(_connection);
                return pgrUserRoleDAO.GetUserProjectGroupRoles(user.Id);
            }
            catch (Exception ex)
            {
                Alert.Error("Произошла ошибка при получении списка ролей пользователя в группах", ex);
            }
            // On failure this falls back to whatever roles the passed user already carries, which
            // may be out of date or null.
            return user.UserRoles;
        }

        public IList<GARTARO.Domain.ProjectGroupUserRole> GetProjectGroupUserRoles(GARTARO.Domain.User user)
        {
            // Runs the same query as GetProjectGroupRoles but without error handling, so
            // exceptions reach the caller.
            var pgrUserRoleDAO = new UserRoleService(_connection);
            return pgrUserRoleDAO.GetUserProjectGroupRoles(user.Id);
        }

        public IList<GARTARO.Domain.ProjectGroupUserRole> GetInitialProjectGroupRoles()
        {
            var pgrUserRoleDAO = new UserRoleService(_connection);
            // Also unguarded: any exception from the service propagates to the caller.
            return pgrUserRoleDAO.CreateInitialUserRoles();
        }

        public void UpdateProjectGroupUserRole(GARTARO.Domain.User user, GARTARO.Domain.ProjectGroup projectGroup, GARTARO.Domain.Role role)
        {
            try
            {
                var pgrUserRoleDAO = new UserRoleService(_connection);
                // Only the three Ids are passed on. A null argument throws here inside the try
                // block and is reported as an alert rather than propagated.
                pgrUserRoleDAO.UpdateUserRole(user.Id, projectGroup.Id, role.Id);
            }
            catch (Exception ex)
            {
                Alert.Error("Произошла ошибка при обновлении данных о роли пользователя в рабочей группе", ex);
            }
        }
    }
}
