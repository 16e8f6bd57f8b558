/*
 * Reads and writes user roles on project groups through three repositories that the constructor
 * creates once on the given connection and reuses for every call. Besides looking up a user's
 * roles and the users with roles, it builds an in-memory default role set covering all project
 * groups and updates one user's role in one group. Every failure is rethrown as a plain Exception
 * wrapping the original; the two lookups also log it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using App.Membership.Dao;
using App.Resources;
using log4net;
using GARTARO.Domain;
using System.Data;

namespace Dialogs
{
    /// <summary>
    /// Класс для работы с пользовательскими ролями на проектные группы
    /// </summary>
    internal class ProjectGroupRoleService
    {
        private static readonly ILog post = LogManager.GetLogger(typeof(ProjectGroupRoleService));

        /// <summary>
        /// Подключение к БД
        /// </summary>
        private readonly IDbConnection _connection;

        /// <summary>
        /// Built once in the constructor on the same connection, so that connection must stay
        /// usable for the whole lifetime of the service.
        /// </summary>
        private readonly ProjectGroupUserRoleRepository _projectGroupUserRoleDal;
        private readonly ProjectGroupRepository _projectGroupDal;
        private readonly RoleRepository _roleDal;

        internal ProjectGroupRoleService(IDbConnection connection)
        {
            this._connection = connection;
            this._projectGroupUserRoleDal = new ProjectGroupUserRoleRepository(_connection);
            this._projectGroupDal = new ProjectGroupRepository(_connection);
            this._roleDal = new RoleRepository(_connection);
        }

        internal List<ProjectGroupUserRole> GetUserRolesByUser(Guid userId)
        {
            try
            {
                var accessInfo = _projectGroupUserRoleDal.GetUserRolesByUser(userId);
                // A null from the repository is passed on as null rather than as an empty list.
                return accessInfo != null ? accessInfo.ToList() : null;
            }
            catch (Exception exc)
            {
                post.ErrorFormat("[Ошибка при получении пользовательских ролей, назначенных пользователю.]", exc);
                throw new Exception("[Ошибка при получении пользовательских ролей, назначенных пользователю.]", exc);
            }
        }

        internal List<User> GetUsersByGroup(int integrationUserId)
        {
            try
            {
                // A null from the repository would make ToList throw ArgumentNullException, which
                // the catch wraps.
                return _projectGroupUserRoleDal.GetUsersWithRoles(integrationUserId).ToList();
            }
            catch (Exception exc)
            {
                post.ErrorFormat("[Ошибка при получении пользователей по ID.]", exc);
                throw new Exception("[Ошибка при получении пользователей по ID.]", exc);
            }
        }

        /// <summary>
        /// Builds roles in memory only and saves nothing: group Id 1 comes first with the role
        /// whose AccessLevel is 3, then every other group gets the role whose AccessLevel is 5.
        /// Groups 1, 2 and 7 give (1, level 3), (2, level 5), (7, level 5). If group 1 or the
        /// level-3 role is missing, FirstOrDefault yields null and the debug line throws
        /// NullReferenceException, which the catch wraps.
        /// </summary>
        internal List<ProjectGroupUserRole> BuildDefaultUserRoles()
        {
            try
            {
                var projectGroups = _projectGroupDal.GetAllProjectGroups();
                var role = _roleDal.GetRoles();
                var userRoles = new List<ProjectGroupUserRole>();
                userRoles.Add(new ProjectGroupUserRole
                {
                    ProjectGroup = projectGroups.FirstOrDefault(x => x.Id == 1),
                    Role = role.FirstOrDefault(x => x.AccessLevel == 3)
                });

                post.DebugFormat("title: {0}, rank: {1} ", userRoles[0].ProjectGroup.Title, userRoles[0].Role.AccessLevel);

                foreach (var projectGroup in projectGroups)
                {
                    // Group 1 already got its entry above, so it is skipped here to avoid a second
                    // one.
                    if (projectGroup.Id != 1)
                    {
                        userRoles.Add(new ProjectGroupUserRole
                        {
                            ProjectGroup = projectGroup,
                            Role = role.FirstOrDefault(x => x.AccessLevel == 5)
                        });
                        post.DebugFormat("title: {0}, rank: {1} ", projectGroup.Title, role.FirstOrDefault(x => x.AccessLevel == 5));
                    }
                }
                return userRoles;
            }
            catch (Exception exc)
            {
                throw new Exception(StringTable.CLi(), exc);
            }
        }
        internal void UpdateUserRole(Guid integrationUserId, int projGroup, int role)
        {
            try
            {
                // The repository takes the group first and the user id second, the reverse of this
                // method's parameter order.
                _projectGroupUserRoleDal.UpdateUserRole(projGroup, integrationUserId, role);
            }
            catch (Exception exc)
            {
                throw new Exception(StringTable.CLJ(), exc);
            }
        }
    }
}
