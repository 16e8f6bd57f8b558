using System;
using System.Collections.Generic;
using System.Linq;
using GARTARO.UserPermission.CommandRuleBase;
using GARTARO.Domain;
using log4net;

namespace GARTARO.UserPermission
{
    /// <summary>
    /// Static entry point for permission checks. Rules are looked up by operation name through
    /// CommandFactory, and failures are logged and reported as "not allowed".
    /// </summary>
    public class PermissionChecker
    {
        private static PermissionChecker _checker;
        private static readonly ILog _log = LogManager.GetLogger(typeof(PermissionChecker));

        private PermissionChecker()
        {
        }

        public static void Init(User user)
        {
            
        }

        public static PermissionChecker Instance
        {
            get
            {
                // Lazy creation without locking; concurrent first calls may each construct an
                // instance.
                if (_checker == null)
                {
                    _checker = new PermissionChecker();
                }
                return _checker;
            }
        }

        /// <summary>
        /// Проверяет, является ли пользователь суперпользователем
        /// </summary>
        /// <param name="user">Пользователь, для которого проверяем доступность</param>
        public static bool IsSuperuser(User user)
        {
            // A user with no role list is treated as holding no role.
            if (user.UserRoles==null) return false;
            // Superuser in any group counts; the group of the role is not examined.
            if (user.UserRoles.FirstOrDefault(ur => ur.Role.AccessLevel==(int) CommandUserRole.Superuser) != null)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Проверяет, является ли пользователь руководителем
        /// </summary>
        /// <param name="user">Пользователь, для которого проверяем доступность</param>
        public static bool IsLeader(User user)
        {
            if (user.UserRoles==null) return false;
            if (user.UserRoles.FirstOrDefault(ur => ur.Role.AccessLevel==(int) CommandUserRole.Leader) != null)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Проверяет, является ли пользователь управляющим
        /// </summary>
        /// <param name="user">Пользователь, для которого проверяем доступность</param>
        /// <param name="projectGroup">Рабочая группа, в которой проверяем роль</param>
        public static bool IsManager(User user, ProjectGroup projectGroup)
        {
            // Only the first role found for this group is examined; if a user has several roles in
            // the same group, later ones are ignored.
            if (user.UserRoles==null) return false;
            ProjectGroupUserRole userRole=user.UserRoles.FirstOrDefault(ur => ur.ProjectGroup.Id==projectGroup.Id);
            if (userRole==null) return false;
            return  (userRole.Role.AccessLevel==(int) CommandUserRole.Leader);
        }

        /// <summary>
        /// Проверяет, является ли пользователь сотрудником
        /// </summary>
        /// <param name="user">Пользователь, для которого проверяем доступность</param>
        /// <param name="projectGroup">Рабочая группа, в которой проверяем роль</param>
        public static bool IsEmployer(User user, ProjectGroup projectGroup)
        {
            // Same first-match rule as IsManager, compared against the employee level.
            if (user.UserRoles==null) return false;
            ProjectGroupUserRole userRole=user.UserRoles.FirstOrDefault(ur => ur.ProjectGroup.Id==projectGroup.Id);
            if (userRole==null) return false;
            return (userRole.Role.AccessLevel==(int) CommandUserRole.Empl);
        }

        /// <summary>
        /// Проверяет, является ли указанная операция доступной для пользователя
        /// </summary>
        public static bool IsOperationAvailable(User user, ProjectGroup projectGroup, string operation)
        {
            try
            {
                // A superuser role, from any group, takes precedence over the role the user holds
                // in the requested group.
                ProjectGroupUserRole superuserRole = user.UserRoles.FirstOrDefault(ur => ur.Role.AccessLevel==(int) CommandUserRole.Superuser);
                ProjectGroupUserRole userRole = user.UserRoles.FirstOrDefault(ur => ur.ProjectGroup.Id == projectGroup.Id);
                // The user must still have some role in the requested group; a superuser with no
                // role in that group is refused here.
                return (userRole == null) ? false : IsAvailable(superuserRole ?? userRole, operation);
            }

            catch (Exception e)
            {
                _log.ErrorFormat("Ошибка при проверке прав доступа на выполнение операции {0} пользователем {1} в рабочей группе {2}: {3}", operation, 
                    user?.Login??"null", projectGroup?.Title??"null", e);
                return false;
            }
            
        }

        /// <summary>
        /// Проверяет, является ли указанная операция доступной для пользователя
        /// </summary>
        public static bool IsOperationAvailable(User user, string operation)
        {
            try
            {
                // Checks against all of the user's roles across every group, so a role in one
                // group can grant the operation in general.
                return IsAvailable(user.UserRoles, operation);
            }
            catch (Exception e)
            {
                _log.ErrorFormat("Ошибка при проверке прав доступа на выполнение операции {0} пользователем {1}: {2}", operation,
                    user?.Login??"null", e);
                return false;
            }
            
        }
        
        /// <summary>
        /// Проверяет, является ли указанная операция доступной для пользователя 
        /// </summary>
        private static bool IsAvailable(IList<ProjectGroupUserRole> userRoles, string operation)
        {
            try
            {
                // Null or empty role list means no rights, and the rule is not looked up at all.
                if (userRoles == null || userRoles.Count == 0) return false;
                List<int> accessLevels = userRoles.Select(ur => ur.Role.AccessLevel).ToList();
                ICommandRule<int> commandRule = CommandFactory.Get(operation);
                // An operation name with no registered rule is an error rather than a refusal, so
                // that callers log it.
                if (commandRule == null) throw new Exception(String.Format("Не найдена команда {0}", operation));
                return commandRule.IsAvailable(accessLevels);
            }
            catch (Exception e)
            {
                throw e;
            }
            
        }

        /// <summary>
        /// Проверяет, является ли указанная операция доступной для пользователя в указанной рабочей группе
        /// </summary>
        private static bool IsAvailable(ProjectGroupUserRole userRole, string operation)
        {
            try
            {
                // A missing role in the group means no rights.
                if (userRole == null) return false;
                int accessLevel = userRole.Role.AccessLevel;
                ICommandRule<int> commandRule = CommandFactory.Get(operation);
                // An unknown operation raises an error, as in the multi-role overload.
                if (commandRule == null) throw new Exception(String.Format("Не найдена команда {0}", operation));
                return commandRule.IsAvailable(accessLevel);
            }
            catch (Exception e)
            {
                throw e;
            }
            
        }

        /// <summary>
        /// Возвращает стандартное сообщение для сотрудника
        /// </summary>
        public static string NotEnoughEmplAccessLevel()
        {
            return
                string.Format(
                    @"Недостаточно прав для выполнения операции. Необходимый минимальный уровень доступа в текущей рабочей группе - ""Сотрудник""");
        }

        /// <summary>
        /// Возвращает стандартное сообщение для руководителя
        /// </summary>
        public static string NotEnoughLeaderAccessLevel()
        {
            return
                string.Format(
                    @"Недостаточно прав для выполнения операции. Необходимый минимальный уровень доступа в текущей рабочей группе - ""Руководитель""");
        }

        /// <summary>
        /// Возвращает стандартное сообщение для суперпользователя
        /// </summary>
        public static string NotEnoughSuperuserAccessLevel()
        {
            return
                string.Format(
                    @"Недостаточно прав для выполнения операции. Необходимый минимальный уровень доступа в текущей рабочей группе - ""Суперпользователь""");
        }

        /// <summary>
        /// Возвращает стандартное сообщение о том, что ролей недостаточно для выполнения действия
        /// </summary>
        public static string NotEnoughAccessLevel()
        {
            return string.Format(@"Недостаточно прав для выполнения операции");
        }
    }
}
