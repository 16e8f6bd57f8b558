/*
 * Operations on project groups built from ProjectGroupRepository, UserRepository and
 * ProjectGroupUserRoleRepository, each created per call on the connection passed to the
 * constructor. CreateGroupWithRoles inserts a group and one role row per existing user, and
 * DeleteGroup removes a group with its role rows. Both run in a single ReadCommitted transaction,
 * so the group and its role rows change together. Most other methods wrap a single repository
 * call. Every catch logs the failure and rethrows it as a plain Exception.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using log4net;
using App.Membership.Dao;
using GARTARO.Domain;
using System.Data;

namespace Dialogs
{
    /// <summary>
    /// Класс для для работы с модулем Проектные группы
    /// </summary>
    internal class ProjectGroupService
    {
        private static readonly ILog post = LogManager.GetLogger(typeof(ProjectGroupService));

        /// <summary>
        /// Соединение с БД.
        /// </summary>
        private readonly IDbConnection _connection;

        /// <summary>
        /// Only the connection is kept; repositories are created fresh in each method, all sharing
        /// it.
        /// </summary>
        internal ProjectGroupService(IDbConnection connection)
        {
            this._connection = connection;
        }

        /// <summary>
        /// Добавляет проектную группу и добавляет в проектную группу всех пользователей с правами администратора в проектной группе
        /// </summary>
        /// <param name="login"> Логин пользователя необходимый для проверки наличия прав администратора или просто пользователя</param>
        /// <param name="title">Наименовангие проектной группы</param>
        /// <returns>Id добавленной в БД проектной группы</returns>
        internal int CreateGroupWithRoles(string login, string title)
        {

            // Both user lists are read before the transaction starts, so they are not part of it.
            var userDal = new UserRepository(_connection);
            var users = userDal.GetAllUsers();
            var admins = userDal.GetUsersWithFullInfo();

            // Begun outside the try, so if beginning the transaction fails, nothing is rolled back
            // and the exception is not wrapped.
            IDbTransaction transaction = _connection.BeginTransaction(IsolationLevel.ReadCommitted);
            try
            {
                var projGroupDal = new ProjectGroupRepository(_connection);
                var projGroup = projGroupDal.InsertProjectGroup(login, title, transaction);

                // Keyed by user id; a repeated id in the user list makes Add throw, which rolls
                // back the inserted group as well.
                IDictionary<Guid, ProjectGroupUserRole> userRoles = new Dictionary<Guid, ProjectGroupUserRole>();
                foreach (var user in users)
                {
                    var projGroupUserRole = new ProjectGroupUserRole()
                    {
                        ProjectGroup = projGroup
                    };

                    // Users whose id also appears in the GetUsersWithFullInfo list get role Id 1
                    // and all others get role Id 5; with users A and B where only A is in that
                    // list, A maps to 1 and B to 5.
                    if (admins.Any(a => a.Id == user.Id))
                    {
                        projGroupUserRole.Role = new Role() { Id = 1 };
                    }
                    else
                    {
                        projGroupUserRole.Role = new Role() { Id = 5 };
                    }

                    userRoles.Add(user.Id, projGroupUserRole);
                }

                var userRoleDal = new ProjectGroupUserRoleRepository(_connection);
                userRoleDal.InsertUserRoles(userRoles, transaction);

                // Commit comes only after both the group insert and the role inserts succeed; the
                // returned Id is that of the inserted group.
                transaction.Commit();

                return projGroup.Id;

            }
            catch (Exception exc)
            {
                if (transaction != null)
                {
                    transaction.Rollback();
                }
                post.ErrorFormat("[Ошибка при добавлении нового проекта.]", exc);
                throw new Exception("Ошибка при добавлении нового проекта.", exc);
            }
        }

        /// <summary>
        /// Получает все проектные группы.
        /// </summary>
        /// <returns>Список проектных сгрупп.</returns>
        internal IList<ProjectGroup> GetAllGroups()
        {
            try
            {
                var projGroupDal = new ProjectGroupRepository(_connection);
                // Returns the repository's result directly, without filtering.
                return projGroupDal.GetAllProjectGroups();
            }
            catch (Exception exc)
            {
                post.ErrorFormat("[Ошибка при получении списка проектных групп.]", exc);
                throw new Exception(string.Format("[Ошибка при получении списка проектных групп.]", exc));
            }
        }


        /// <summary>
        /// A user holding any role with AccessLevel 1 in any group gets every group; otherwise a
        /// group is kept only if the user holds a role in it with AccessLevel at most opr. For opr
        /// 3 and roles (group 2, level 3) and (group 4, level 5), only group 2 is returned.
        /// login.UserRoles has to be filled in, as UserService.GetUserWithRoles does; otherwise the
        /// resulting exception is wrapped by the catch.
        /// </summary>
        internal IList<ProjectGroup> GetGroupsForUser(User login, int opr)
        {
            try
            {
                var res = new ProjectGroupService(_connection);
                return res.GetAllGroups().Where(pg => (login.UserRoles.Any(ur => ur.Role.AccessLevel == 1)) || (login.UserRoles.Any(ur => ur.Role.AccessLevel <= opr && ur.ProjectGroup.Id == pg.Id))).ToList();
            }
            catch (Exception exc)
            {
                post.ErrorFormat("[Ошибка при получении списка прав доступа для пользователя с логином]. Ошибка: [{0}]. ", login.Login, exc);
                throw new Exception(string.Format("[Ошибка при получении списка прав доступа для пользователя с логином]. Ошибка: [{0}]. ", login.Login, exc));
            }
        }

        /// <summary>
        /// Метод для получения набора ролей на проект группу для пользователя
        /// </summary>
        /// <param name="userId">Id пользователя</param>
        internal IList<ProjectGroupUserRole> GetGroupRoles(Guid userId)
        {
            List<ProjectGroupUserRole> accessInfo = new List<ProjectGroupUserRole>();
            try
            {
                return accessInfo;
            }
            catch (Exception exc)
            {
                post.ErrorFormat("[Ошибка при добавлении нового проекта.]", exc);
                throw new Exception("Ошибка при добавлении нового проекта.", exc);
            }
        }

        /// <summary>
        /// Получает проектную группу по ID.
        /// </summary>
        /// <param name="id">ID проектной группы.</param>
        /// <returns>Проектная группа.</returns>
        internal ProjectGroup GetGroup(Guid id)
        {
            try
            {
                var projGroupDal = new ProjectGroupRepository(_connection);
                // Looks the group up by Guid; GetGroupById below uses the integer Id instead.
                return projGroupDal.FindProjectGroupByGuid(id);
            }
            catch (Exception exc)
            {
                post.ErrorFormat("[Ошибка при получении проектной группы по ID.]", exc);
                throw new Exception("Ошибка при получении проектной группы по ID.", exc);
            }
        }

        /// <summary>
        /// Получает проектную группу по ID.
        /// </summary>
        /// <param name="id">ID проектной группы.</param>
        /// <returns>Проектная группа.</returns>
        internal ProjectGroup GetGroupById(int id)
        {
            try
            {
                var projGroupDal = new ProjectGroupRepository(_connection);
                return projGroupDal.FindProjectGroupById(id);
            }
            catch (Exception exc)
            {
                post.ErrorFormat("[Ошибка при получении проектной группы по номеру.]", exc);
                throw new Exception("Ошибка при получении проектной группы по номеру.", exc);
            }
        }

        /// <summary>
        /// Добавляет проектную группу.
        /// </summary>
        /// <param name="projGroup">Модель проектной группы.</param>
        /// <returns>Число, которое обозначает успешность добавления проектной группы.</returns>
        internal int AddGroup(ProjectGroup projGroup)
        {
            try
            {
                var projGroupDal = new ProjectGroupRepository(_connection);
                return projGroupDal.CountUsersInGroup(projGroup);
            }
            catch (Exception exc)
            {
                post.ErrorFormat("[Ошибка при добавлении проектной группы.]", exc);
                throw new Exception("[Ошибка при добавлении проектной группы.]", exc);
            }
        }

        /// <summary>
        /// Получает список ID всех родительских проектных групп по их ID.
        /// </summary>
        /// <param name="ids">ID проектных групп.</param>
        /// <returns>ID всех родительских ID проектных групп.</returns>
        internal IList<Guid> AddGroups(IList<ProjectGroup> ids)
        {
            try
            {
                var projGroupDal = new ProjectGroupRepository(_connection);
                // Hands the whole list to GetGroupGuids and returns its Guids.
                return projGroupDal.GetGroupGuids(ids);
            }
            catch (Exception exc)
            {
                post.ErrorFormat("[Ошибка при получении ID родительских проектных групп.]", exc);
                throw new Exception("[Ошибка при получении ID родительских проектных групп.]", exc);
            }
        }

        /// <summary>
        /// Обновляет проектную группу.
        /// </summary>
        /// <param name="projGroup">Модель проектной группы.</param>
        internal void UpdateGroup(ProjectGroup projGroup)
        {
            try
            {
                var projGroupDal = new ProjectGroupRepository(_connection);
                // A single repository call without a transaction.
                projGroupDal.UpdateProjectGroup(projGroup);
            }
            catch (Exception exc)
            {
                post.ErrorFormat("[Ошибка при обновлении проектной группы.]", exc);
                throw new Exception("[Ошибка при обновлении проектной группы.]", exc);
            }
        }

        /// <summary>
        /// Обновляет проектную группу.
        /// </summary>
        /// <param name="projGroup">Модель проектной группы.</param>
        internal void ModifyGroup(Guid _id, ProjectGroup projGroup)
        {
            try
            {
                var projGroupDal = new ProjectGroupRepository(_connection);
                // Passes the Guid and the group to AssignGroupGuid, without a transaction.
                projGroupDal.AssignGroupGuid(_id, projGroup);
            }
            catch (Exception exc)
            {
                post.ErrorFormat("[Ошибка при обновлении проектной группы.]", exc);
                throw new Exception("[Ошибка при обновлении проектной группы.]", exc);
            }
        }

        /// <summary>
        /// Удаляет проектную группу
        /// </summary>
        /// <param name="projGroup">Проектная группа.</param>
        internal void DeleteGroup(ProjectGroup projGroup)
        {
            // Begun outside the try, as in CreateGroupWithRoles, and shared by both deletions.
            IDbTransaction transaction = _connection.BeginTransaction(IsolationLevel.ReadCommitted);
            try
            {
                var projGroupDal = new ProjectGroupRepository(_connection);
                var userRoleDal = new ProjectGroupUserRoleRepository(_connection);

                // Role rows of the group are removed before the group row they refer to; both
                // deletions commit together or are rolled back together.
                userRoleDal.DeleteUserRolesByProjectGroup(projGroup.Id, transaction);
                projGroupDal.DeleteProjectGroup(projGroup.Id, transaction);

                transaction.Commit();
            }
            catch (Exception exc)
            {
                if (transaction != null)
                {
                    transaction.Rollback();
                }
                post.ErrorFormat("[Ошибка при удалении проектной группы.]", exc);
                throw new Exception("[Ошибка при удалении проектной группы.]", exc);
            }
        }
    }
}
