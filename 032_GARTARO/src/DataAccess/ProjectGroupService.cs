/*
 * Manages project groups over one shared connection, creating a ProjectGroupDao or
 * ProjectGroupUserRoleDao for each call. Creating a group also gives every top-level user a role
 * row in it, and deleting a group removes its role rows first. Both of these run in a single
 * ReadCommitted transaction, so a group and its role rows change together. Reads, updates and
 * procedure moves run without a transaction. Each method logs a failure and rethrows it as a new
 * Exception. Most attach the original as InnerException, while GetProjectGroups and
 * GetAvailableProjectGroups format the original into the message instead.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using GARTARO.Domain;
using BankStatementImport;
using DebtorAccounts;
using log4net;

namespace DataAccess
{
    /// <summary>
    /// Класс для создания сервиса работы с рабочими группами
    /// </summary>
    internal class ProjectGroupService
    {
        /// <summary>
        /// Журналирование событий
        /// </summary>
        private static readonly ILog _logger = 
            LogManager.GetLogger(typeof(ProjectGroupService));


        /// <summary>
        /// Used by every DAO built here and never opened, closed or disposed by this class; the
        /// caller owns its lifetime.
        /// </summary>
        private readonly IDbConnection _connection;                // Объект подключения к бд

        internal ProjectGroupService(IDbConnection connection)
        {
            _connection = connection;
        }

        /// <summary>
        /// Добавление рабочей группы и назначение уровней доступа всем пользователям
        /// </summary>
        /// <param name="title"></param>
        /// <param name="description"></param>
        /// <returns></returns>
        /// <exception cref="Exception"></exception>
        internal int AssignUserAccessLevels(string title, string description)
        {
            // Both user lists are read before the transaction and outside the try. A failure in
            // either reaches the caller without logging, wrapping or rollback.
            var userDao = new UserDao(_connection);

            var allUsers = userDao.GetTopLevelUsers();                                        // Список всех пользователей огранизации  

            // Membership in this list decides which users receive role Id 1; it is matched against
            // allUsers by User.Id.
            var superUsers = userDao.GetAdministrators();                                     // Список всех суперпользователей огранизации

            var tr =
                _connection.BeginTransaction(
                    IsolationLevel.ReadCommitted);

            try
            {
                var projectGroupDao = new ProjectGroupDao(_connection);

                // The group is inserted first because the returned object is attached to every
                // role row built below, and its Id becomes the method's return value.
                var generalProjectGroup = projectGroupDao.InsertProjectGroup(title, description, tr);

                // Создание и обновление списка всех пользователей и их ролей в рабочей группе
                IDictionary<Guid, ProjectGroupUserRole> userGroups = new Dictionary<Guid, ProjectGroupUserRole>();
                // For example, with three users of whom one is also in superUsers, the loop leaves
                // three entries: one with Role Id 1 and two with Role Id 5.
                foreach (var user in allUsers)
                {
                    var userGroup = new ProjectGroupUserRole
                    {
                        ProjectGroup = generalProjectGroup         // Рабочая группа в которой заданы пользователи
                    };

                    // Если суперпользователь, то ему выдаем самый высокий уровень доступа
                    if (superUsers.Any(u => u.Id == user.Id))
                    {
                        userGroup.Role = new Role { Id = 1 };   // Полный доступ
                    }
                    else
                    {
                        // Only the Id is set on the Role object passed on; no access level or
                        // title is filled in.
                        userGroup.Role = new Role{ Id = 5 };
                    }

                    // Dictionary.Add throws if GetTopLevelUsers yields the same Id twice. The
                    // catch then rolls back the group insert as well.
                    userGroups.Add(user.Id, userGroup);
                }

                ProjectGroupUserRoleDao userRoleDAL = new ProjectGroupUserRoleDao(_connection);
                // All role rows are written in one call within tr, and Commit follows, so the
                // group and its role rows are committed together.
                userRoleDAL.InsertUserRolesByUser(userGroups, tr);
                tr.Commit();

                return generalProjectGroup.Id; 
            }
            catch (Exception ex)
            {
                // Rollback undoes the group insert and any role rows written before the failure.
                if(tr != null) tr.Rollback();
                _logger.ErrorFormat("Ошибка при получении уровней доступа пользователя в рабочих группах: {0}", ex);
                throw new Exception("Ошибка при получении уровней доступа пользователя в рабочих группах", ex);
            }
        }

        /// <summary>
        /// Получение всех рабочих групп
        /// </summary>
        /// <returns></returns>
        /// <exception cref="Exception"></exception>
        internal IList<ProjectGroup> GetProjectGroups()
        {
            try
            {
                var projectGroup = new ProjectGroupDao(_connection);

                return projectGroup.GetAllProjectGroups();
            }
            catch (Exception ex)
            {
                _logger.ErrorFormat("Ошибка при получении списка рабочих групп:\r\nСообщение об ошибке: {0}", ex);
                // The original exception is formatted into the message, including its stack trace,
                // and is not kept as InnerException.
                throw new Exception(string.Format("Ошибка при получении списка рабочих групп:\r\nСообщение об ошибке: {0}", ex));
            }
        }

        /// <summary>
        /// Получение всех рабочих групп, доступных указанному пользователю с указанным уровнем доступа
        /// </summary>
        /// <param name="user"></param>
        /// <param name="accessLevel"></param>
        /// <returns></returns>
        /// <exception cref="Exception"></exception>
        internal IList<ProjectGroup> GetAvailableProjectGroups(User user, int accessLevel)
        {
            try
            {
                // Goes through a second ProjectGroupService on the same connection, so the full
                // group list is loaded by GetProjectGroups and then filtered in memory.
                var service = new ProjectGroupService(_connection);
                // A user with any role of AccessLevel 1, in any group, gets every group. Otherwise
                // a group is kept only if the user has a role in that group with AccessLevel at or
                // below accessLevel. For example, with accessLevel 3 and roles of level 3 in group
                // 2 and level 5 in group 4, only group 2 is returned. user.UserRoles must be
                // filled, as GetUserById does; a null list makes Any throw, which the catch wraps.
                return service.GetProjectGroups().Where(m =>
                        user.UserRoles.Any(r => r.Role.AccessLevel == 1) ||
                        user.UserRoles.Any(r => r.Role.AccessLevel <= accessLevel && r.ProjectGroup.Id == m.Id)
                ).ToList();
            }
            catch (Exception ex)
            {
                _logger.ErrorFormat("Ошибка при получении списка доступных пользователю {0} рабочих групп:\r\nСообщение об ошибке: {1}", user.Login, ex);
                throw new Exception(string.Format("Ошибка при получении списка доступных пользователю {0} рабочих групп:\r\nСообщение об ошибке: {1}", user.Login, ex));
            }
        }

        /// <summary>
        /// Получение списка рабочих групп пользователя и их ролей для текущего пользователя
        /// </summary>
        /// <param name="userId">Идентификатор пользователя</param>
        /// <returns></returns>
        /// <exception cref="Exception"></exception>
        internal IList<ProjectGroupUserRole> GetProjectGroupUserRoles(Guid userId)
        {
            var userGroups = new List<ProjectGroupUserRole>();

            try
            {
                return userGroups;
            }
            catch (Exception ex)
            {
                _logger.ErrorFormat("Ошибка при получении уровней доступа пользователя в рабочих группах: {0}", ex);
                throw new Exception("Ошибка при получении уровней доступа пользователя в рабочих группах", ex);
            }
        }

        /// <summary>
        /// Получение рабочей группы по идентификатору процедуры
        /// </summary>
        /// <param name="procedureId"></param>
        /// <returns></returns>
        /// <exception cref="Exception"></exception>
        internal ProjectGroup GetProjectGroupByProcedure(Guid procedureId)
        {
            try
            {
                var projectGroupDao = new ProjectGroupDao(_connection);
                // Finds the group that holds the given procedure. What comes back when no group
                // does is decided by the DAO.
                return projectGroupDao.GetProjectGroupByManagerProcedureId(procedureId);
            }
            catch (Exception ex)
            {
                _logger.ErrorFormat("Ошибка при получении рабочей группы по идентификатору процедуры: {0}", ex);
                throw new Exception("Ошибка при получении рабочей группы по идентификатору процедуры", ex);
            }
        }

        /// <summary>
        /// Получение рабочей группы по идентификатору
        /// </summary>
        /// <param name="projectGroupId"></param>
        /// <returns></returns>
        /// <exception cref="Exception"></exception>
        internal ProjectGroup GetProjectGroupById(int projectGroupId)
        {
            try
            {
                var projectGroupDao = new ProjectGroupDao(_connection);
                return projectGroupDao.GetProjectGroupById(projectGroupId);
            }
            catch (Exception ex)
            {
                _logger.ErrorFormat("Ошибка при получении рабочей группы по идентификатору рабочей группы: {0}", ex);
                throw new Exception("Ошибка при получении рабочей группы по идентификатору рабочей группы", ex);
            }
        }

        /// <summary>
        /// Получение количества процедур в рабочей группе
        /// </summary>
        /// <param name="projectGroup"></param>
        /// <returns></returns>
        /// <exception cref="Exception"></exception>
        internal int CountProceduresInProjectGroup(ProjectGroup projectGroup)
        {
            try
            {
                var projectGroupDao = new ProjectGroupDao(_connection);
                // Counts the procedures the DAO finds for this group; no transaction is opened.
                return projectGroupDao.CountManagerProcedures(projectGroup);
            }
            catch (Exception ex)
            {
                _logger.ErrorFormat("Произошла ошибка при получении количества процедур в рабочей группе: {0}", ex);
                throw new Exception("Произошла ошибка при получении количества процедур в рабочей группе", ex);
            }
        }

        /// <summary>
        /// Получение идентификаторов процедур в рабочих группах
        /// </summary>
        /// <param name="groups"></param>
        /// <returns></returns>
        /// <exception cref="Exception"></exception>
        internal IList<Guid> GetProcedureIds(IList<ProjectGroup> groups)
        {
            try
            {
                var projectGroupDao = new ProjectGroupDao(_connection);
                // The whole list of groups is passed in one DAO call, and the ids come back as the
                // DAO collects them.
                return projectGroupDao.GetManagerProcedureIds(groups);
            }
            catch (Exception ex)
            {
                _logger.ErrorFormat("Произошла ошибка при получении списка идентификаторов процедур: {0}", ex);
                throw new Exception("Произошла ошибка при получении списка идентификаторов процедуре", ex);
            }
        }

        /// <summary>
        /// Редактирование данных о рабочей группе
        /// </summary>
        /// <param name="projectGroup"></param>
        internal void UpdateProjectGroup(ProjectGroup projectGroup)
        {
            try
            {
                var projectGroupDao = new ProjectGroupDao(_connection);
                // No transaction is opened here; the DAO call runs directly on the connection.
                projectGroupDao.UpdateProjectGroup(projectGroup);
            }
            catch (Exception ex)
            {
                _logger.ErrorFormat("Ошибка при обновлении данных о рабочей группе: {0}", ex);
                throw new Exception("Ошибка при обновлении данных о рабочей группе", ex);
            }
        }

        /// <summary>
        /// Перенос процедуры в рабочую группу
        /// </summary>
        /// <param name="id"></param>
        /// <param name="projectGroup"></param>
        internal void UpdateProjectGroupById(Guid id, ProjectGroup projectGroup)
        {
            try
            {
                var projectGroupDao = new ProjectGroupDao(_connection);
                // The call made is MoveManagerProcedure, which moves the procedure identified by
                // id into projectGroup.
                projectGroupDao.MoveManagerProcedure(id, projectGroup);
            }
            catch (Exception ex)
            {
                _logger.ErrorFormat("Ошибка при обновлении данных о рабочей группе: {0}", ex);
                throw new Exception("Ошибка при обновлении данных о рабочей группе", ex);
            }
        }

        /// <summary>
        /// Удаление рабочей группы
        /// </summary>
        /// <param name="projectGroup"></param>
        internal void DeleteProjectGroup(ProjectGroup projectGroup)
        {
            var tr =
                _connection.BeginTransaction(
                    IsolationLevel.ReadCommitted);
            try
            {
                var projectGroupDao = new ProjectGroupDao(_connection);
                ProjectGroupUserRoleDao userRoleDal = new ProjectGroupUserRoleDao(_connection);
                // Role rows for the group are deleted before the group row, inside the same
                // transaction, so on failure neither deletion persists.
                userRoleDal.DeleteRolesByProjectGroup(projectGroup.Id, tr);

                // Удаление рабочей группы
                projectGroupDao.DeleteProjectGroup(projectGroup.Id, tr);

                tr.Commit();
            }
            catch (Exception ex)
            {
                if(tr != null) tr.Rollback();
                _logger.ErrorFormat("Ошибка при удалении данных о рабочей группе: {0}", ex);
                throw new Exception("Ошибка при удалении данных о рабочей группе", ex);
            }
        }
    }
}
