/*
 * Answers permission questions for a User from its UserRoles, where each role links a ProjectGroup
 * to a Role with an integer AccessLevel. The direct checks compare levels with the fixed values 1,
 * 2 and 3. The property-based checks ask CommandRegistry for a command by name and pass it either
 * all of the user's levels or a single one. In the property-based checks, any exception, including
 * an unknown property, is logged and turned into false. The checks are static, and GetInstance
 * only returns one lazily created object.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using GARTARO.DBHelpers;
using GARTARO.Domain;
using App.Resources;
using log4net;
using System.Linq;

namespace App.Messages
{
    /// <summary>
    /// Класс выполняет проверки прав доступа для конкретного пользователя
    /// </summary>
    public class UserRoleChecker
    {
        /// <summary>
        /// Created on the first GetInstance call and then reused.
        /// </summary>
        private static UserRoleChecker _instance;

        private static readonly ILog Log =
           LogManager.GetLogger(typeof(UserRoleChecker));

        private UserRoleChecker() { }

        public static void HandleUserUpdate(User user)
        {
            return;
        }

        public static UserRoleChecker GetInstance()
        {
            if (_instance == null)
                _instance = new UserRoleChecker();
            return _instance;
        }

        #region checks

        /// <summary>
        /// Метод проверки роли
        /// </summary>
        /// <param name="user"></param>
        /// <returns></returns>
        public static bool HasAdminRole(User user)
        {
            // Any role with AccessLevel 1 counts, whatever its group. The user itself must not be
            // null.
            if (user.UserRoles == null) return false;
            var role = user.UserRoles.FirstOrDefault(i => i.Role.AccessLevel == 1);
            if (role != null)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Метод проверки роли
        /// </summary>
        /// <param name="user"></param>
        /// <returns></returns>
        public static bool HasManagerRole(User user)
        {

            if (user.UserRoles == null) return false;
            // True when any role, in any group, has AccessLevel 2.
            var role = user.UserRoles.FirstOrDefault(i => i.Role.AccessLevel == 2);

            if (role != null)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Метод проверки обычной роли
        /// </summary>
        /// <param name="user"></param>
        /// <param name="projectGroup"></param>
        /// <returns></returns>
        public static bool IsManagerOfGroup(User user, ProjectGroup projectGroup)
        {

            if (user.UserRoles == null) return false;
            // Only the first role for the group is examined. If a user has two roles in one group,
            // the second one is ignored.
            var role = user.UserRoles.FirstOrDefault(i => i.ProjectGroup.Id == projectGroup.Id);

            if (role == null)
            {
                return false;
            }

            return role.Role.AccessLevel == 2;
        }

        /// <summary>
        /// Метод проверки обычной роли
        /// </summary>
        /// <param name="user"></param>
        /// <param name="projectGroup"></param>
        /// <returns></returns>
        public static bool IsEditorOfGroup(User user, ProjectGroup projectGroup)
        {

            if (user.UserRoles == null) return false;
            // Matches groups by Id, so a different ProjectGroup instance with the same Id also
            // counts.
            var role = user.UserRoles.FirstOrDefault(i => i.ProjectGroup.Id == projectGroup.Id);

            if (role == null)
            {
                return false;
            }

            return role.Role.AccessLevel == 3;
        }

        /// <summary>
        /// Метод проверки роли для конкретной проектной группы и для конкретного общего права
        /// </summary>
        /// <param name="user"></param>
        /// <param name="project"></param>
        /// <param name="property"></param>
        /// <returns></returns>
        public static bool HasGroupAccess(User user, ProjectGroup project ,string property)
        {
            try
            {
                // A level-1 role found in any group replaces the group's own role, but only when
                // the user has some role in the requested group. Example: a user with level 1 in
                // group A and level 3 in group B is checked as level 1 for group B but gets false
                // for group C.
                ProjectGroupUserRole adminRole = user.UserRoles.FirstOrDefault(i => i.Role.AccessLevel == 1);
                ProjectGroupUserRole role = user.UserRoles.FirstOrDefault(i => i.ProjectGroup.Id == project.Id);
                // считаем что прав нет
                if (role == null) return false;

                return CheckProjGroupRoleAccessLevelByCommonAccessCode(adminRole ?? role, property);
            }
            catch (Exception ex)
            {
                Log.ErrorFormat(
                            StringTable.localization47,
                            property
                            , user?.Login ?? StringTable.localization48
                            , project?.Title ?? StringTable.localization48
                            , ex);
                // A null user, a null UserRoles list or an unknown property all end here as false
                // after logging.
                return false;
            }
        }

        public static bool HasAccess(User user, string property)
        {
            try
            {
                // Checks across every role the user holds, regardless of group.
                return CheckProjectGroupUserRoleCommon(user.UserRoles, property);
            }
            catch(Exception ex)
            {
                Log.ErrorFormat(
                            StringTable.localization49
                            , (object)property
                            , user.Login
                            , ex);
                return false;
            }

        }

        /// <summary>
        /// Метод проверки прав пользователя на определнное действие (опредлено параметром property).
        /// </summary>
        /// <param name="roles">Список ролей.</param>
        /// <param name="property">Требуемое право на действие.</param>
        /// <returns></returns>
        private static bool CheckProjectGroupUserRoleCommon(IList<ProjectGroupUserRole> roles, string property) {
            if (roles == null) return false;
            if (roles.Count == 0) return false;
            // Levels are collected from all roles, duplicates included, and the command's list
            // overload makes the decision.
            var rolesIds = roles.Select(
                i => i.Role.AccessLevel).ToList();

            var compareValues = CommandRegistry.GetCommand(property);

            // An unregistered property throws here; HasAccess turns that into a logged false.
            if (compareValues == null) throw new Exception(string.Format(StringTable.localization50
                , property));

            return compareValues.IsValid(rolesIds);
        }


        private static bool CheckProjGroupRoleAccessLevelByCommonAccessCode(ProjectGroupUserRole role, string property)
        {
            if (role == null)
                return false;
            // Only this one role's level is passed to the command's single-level overload.
            var tmpAccessLevel = role.Role.AccessLevel;

            var compareValues = CommandRegistry.GetCommand(property);

            if (compareValues == null) throw new Exception(string.Format(StringTable.localization50
                , property));

            return compareValues.IsValid(tmpAccessLevel);
        }

        public static string GetAccessErrorMessage()
        {
            return StringTable.localization51;
        }

        public static string GetRoleErrorMessage()
        {
            return StringTable.localization52;
        }

        public static string GetPermissionErrorMessage()
        {
            return StringTable.localization53;
        }

        public static string GetValidationErrorMessage()
        {
            return StringTable.localization54;
        }

        #endregion
    }
}
