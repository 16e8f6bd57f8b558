using System.Linq;
using GARTARO.Domain;
using DataAccess;
using System;
using System.Collections.Generic;
using System.Data;
using AccountCreation;
using BankStatementImport;
using log4net;

namespace App.DataExchange
{
    /// <summary>
    ///     Класс выполняет работу по получению пользователей или их ролей в рабочей группе
    /// например, получение всех суперпользователей в рабочей группе
    /// </summary>
    internal class UserRoleService
    {
        /// <summary>
        /// Журналирование событий
        /// </summary>
        private static readonly ILog _logger =
            LogManager.GetLogger(typeof(UserRoleService));

        private readonly IDbConnection _connection;                // Объект подключения к бд

        private readonly RoleDao _roleDal;
        private readonly ProjectGroupUserRoleDao _userRoleDal;
        private readonly ProjectGroupDao _projectGroupDal;


        #region Public Methods

        /// <summary>
        /// All three DAOs share the one connection passed in, so every call made by this service
        /// runs on whatever state that connection is in; the service never opens, closes or
        /// disposes it.
        /// </summary>
        internal UserRoleService(IDbConnection conn)
        {
            _connection = conn;

            _userRoleDal = new ProjectGroupUserRoleDao(_connection);
            _roleDal = new RoleDao(_connection);
            _projectGroupDal = new ProjectGroupDao(_connection);
        }
        #endregion

        /// <summary>
        /// Получение всех рабочих групп и уровней доступа пользователя в них
        /// </summary>
        /// <param name="userId"></param>
        /// <returns></returns>
        /// <exception cref="Exception"></exception>
        internal List<ProjectGroupUserRole> GetUserProjectGroupRoles(Guid userId)
        {
            // Every failure is logged and rethrown wrapped in a plain Exception, so callers see
            // the DAO error only through InnerException.
            try
            {
                var userGroups = _userRoleDal.GetUserRoles(userId);

                // A null result from the DAO is passed through as null rather than turned into an
                // empty list, so callers must check for null.
                return userGroups?.ToList();
            }
            catch (Exception ex)
            {
                _logger.ErrorFormat("Ошибка при получении списка рабочих групп в которых состоит пользователь: {0}", ex);
                throw new Exception(
                    "Ошибка при получении списка рабочих групп в которых состоит пользователь", ex);
            }
        }

        /// <summary>
        /// Получение всех суиерпользователей
        /// </summary>
        /// <param name="projectGroupId"></param>
        /// <returns></returns>
        /// <exception cref="Exception"></exception>
        internal List<User> GetUsersByAccessLevel(int projectGroupId)
        {
            try
            {
                // Unlike the method above, a null result from the DAO here throws inside the try
                // and reaches the caller as the wrapped exception.
                return _userRoleDal.GetUsersByAccessLevel(projectGroupId).ToList();
            }
            catch (Exception ex)
            {
                _logger.ErrorFormat("Ошибка при получении всех суперпользователей: {0}", ex);
                throw new Exception("Ошибка при получении всех суперпользователей", ex);
            }
        }

        /// <summary>
        /// Создание начального списка уровней доступа и рабочих групп для пользователя
        /// </summary>
        /// <returns></returns>
        internal List<ProjectGroupUserRole> CreateInitialUserRoles()
        {
            // The list is built in memory only; nothing is written to the database here.
            try
            {
                // Получаем список всех рабочих групп
                var allProjectGroups = _projectGroupDal.GetAllProjectGroups();

                //Получаем список всех уровней доступа
                var allRoles = (List<Role>)_roleDal.GetRoles();

                //Создаем список рабочих групп и соответствующих им уровней доступов для добавленного в систему пользователя

                var userGroups = new List<ProjectGroupUserRole>();
                //Добавляем доступ к рабочей группе "по умолчанию"
                userGroups.Add(
                    new ProjectGroupUserRole
                    {
                        ProjectGroup = allProjectGroups.FirstOrDefault(m => m.Id == 1),
                        Role = allRoles.FirstOrDefault(m => m.AccessLevel == 3)
                    }
                );

                // Throws if no group has Id 1 or no role has access level 3, because ProjectGroup
                // or Role is then null; the catch below wraps that as a creation error.
                _logger.DebugFormat("Рабочая группа: {0} Уровень доступа: {1}", userGroups[0].ProjectGroup.Title, userGroups[0].Role.AccessLevel);

                //Всем остальным рабочим группам присваиваем уровень доступа 5
                foreach (var projectGroup in allProjectGroups)
                {
                    // Group 1 already received level 3 above, so it is skipped to keep exactly one
                    // entry per group; for groups 1, 2 and 7 the result is 1→3, 2→5, 7→5.
                    if (projectGroup.Id != 1)
                    {
                        userGroups.Add(new ProjectGroupUserRole
                        {
                            ProjectGroup = projectGroup,
                            Role = allRoles.FirstOrDefault(m => m.AccessLevel == 5)
                        });

                        // This logs the Role object itself rather than its AccessLevel, so the
                        // text depends on Role's ToString.
                        _logger.DebugFormat("Рабочая группа: {0} Уровень доступа: {1}", projectGroup.Title, allRoles.FirstOrDefault(m => m.AccessLevel == 5));
                    }
                }

                return userGroups;
            }
            catch (Exception ex)
            {
                // No log entry is written on this path, unlike the other methods of this class.
                throw new Exception("Ошибка при создании начального списка ролей пользователя в рабочих группах", ex);
            }
        }

        /// <summary>
        /// Обновление уровня доступа указанного пользователя для указанной рабочей группы
        /// </summary>
        /// <param name="userId">Идентификатор пользователя</param>
        /// <param name="pgroupId">Идентификатор рабочей группы</param>
        /// <param name="roleId">Идентификатор уровня доступа</param>
        internal void UpdateUserRole(Guid userId, int pgroupId, int roleId)
        {
            try
            {
                // The DAO takes the group id before the user id, the reverse of this method's
                // parameter order.
                _userRoleDal.UpdateUserRole(pgroupId, userId, roleId);
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при обновлении роли пользователя в рабочей группе", ex);
            }
        }

    }
}
