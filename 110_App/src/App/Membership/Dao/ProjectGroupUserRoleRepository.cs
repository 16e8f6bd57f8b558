/*
 * Reads and writes the links between users, project groups and roles in the user_project_role_link
 * table, using the connection handed to the constructor and kept by DbAccessBase. Every statement
 * is assembled from StringTable fragments and bound with DatabaseHelpers parameters. The two
 * insert overloads stage rows in a ProjectGroupUserRoleDataSet and let a data adapter push them.
 * The reads fill the same typed dataset and turn its records into ProjectGroupUserRole objects.
 * Writes that accept an IDbTransaction attach it to their command, so a caller can group role
 * changes with other work, and most failures are logged before being rethrown as
 * DataMappingException.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using GARTARO.Domain;
using App.DocumentScanning;
using App.Resources;
using App.WebHost;
using Dialogs;
using log4net;

namespace App.Membership.Dao
{
    /// <summary>
    /// Данные в таблице user_project_role_link
    /// </summary>
    internal class ProjectGroupUserRoleRepository : DbAccessBase
    {
        /// <summary>
        /// One logger shared by every instance, used to record failures before they are wrapped and
        /// rethrown.
        /// </summary>
        private static readonly ILog Log = LogManager.GetLogger(typeof(ProjectGroupUserRoleRepository));

        /// <summary>
        /// Every command below is created from this connection through the inherited Connection
        /// property.
        /// </summary>
        public ProjectGroupUserRoleRepository(IDbConnection connection)
            : base(connection)
        {
        }

        #region IProjectUserRoleModel

        /// <summary>
        /// Сохраняет коллекцию ролей пользователя в таблице user_project_role_link
        /// </summary>
        /// <param name="userId">Id пользователя</param>
        /// <param name="userRoles">Коллекция ролей</param>
        /// <param name="transaction">Активная транзакция</param>
        public void InsertUserRoles(Guid userId, IList<ProjectGroupUserRole> userRoles, IDbTransaction transaction)
        {
            // The insert text is four StringTable pieces in order: the statement head, the column
            // list, the values keyword and the parameter list. The parameter names added below
            // must match the ones in that last piece.
            StringBuilder sqlText = new StringBuilder();
            sqlText.Append(StringTable.InsertUserProjectRoleLink());
            sqlText.Append(StringTable.UserProjectRoleLinkColumns());
            sqlText.Append(StringTable.ValuesKeyword());
            sqlText.Append(StringTable.UserProjectRoleLinkValues());

            try
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.CommandText = sqlText.ToString();
                    // With the caller's transaction attached, every row the adapter inserts
                    // belongs to it, so a rollback by the caller removes all of them together.
                    command.Transaction = transaction;
                    // Rows are staged in a fresh typed dataset. Each added row is in the Added
                    // state, which is what makes the adapter run the insert command for it.
                    ProjectGroupUserRoleDataSet data = new ProjectGroupUserRoleDataSet();
                    // Each role gives one row, so roles in groups 3 and 5 produce two rows with
                    // the same user_id. An empty list stages nothing and no statement runs. A null
                    // list throws inside the try and reaches the caller as DataMappingException.
                    foreach (ProjectGroupUserRole userRole in userRoles)
                    {
                        ProjectGroupUserRoleDataSet.ProjectGroupUserRoleRow row = data.UserProjectRoleLink.NewUserProjectRoleLinkRow();
                        // Only the Id of ProjectGroup and of Role is taken. A null ProjectGroup or
                        // Role fails here and is wrapped like any other error.
                        row.project_group_id = userRole.ProjectGroup.Id;
                        row.role_id = userRole.Role.Id;
                        row.user_id = userId;
                        data.UserProjectRoleLink.AddUserProjectRoleLinkRow(row);
                    }
                    IDbDataAdapter adapter = DatabaseHelpers.CreateAdapter(Connection);
                    // Each parameter is declared with a type and a dataset column name, which ties
                    // it to a row field so the adapter can fill it from every staged row.
                    DatabaseHelpers.AddSizedParameter(command, StringTable.ProjectGroupIdParameter(), DbType.Int32, 0, StringTable.ProjectGroupIdColumn());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.RoleIdParameter(), DbType.Int32, 0, StringTable.RoleIdColumn());
                    // The user id parameter name is shared with DeleteUserRolesByUser and with
                    // UserRepository's insert and delete, and it must match the name in the values
                    // fragment.
                    DatabaseHelpers.AddSizedParameter(command, StringTable.CachedString754(), DbType.Guid, 0, StringTable.UserIdColumn());

                    // Clearing first leaves exactly one mapping, from the StringTable.DefaultTable
                    // source name to the link table. Update(DataSet) uses this mapping to find
                    // which table's rows to send.
                    adapter.TableMappings.Clear();
                    adapter.TableMappings.Add(StringTable.DefaultTable(), StringTable.UserProjectRoleLinkTable());
                    adapter.InsertCommand = command;
                    // Update runs the insert command once per Added row. On the first failure the
                    // exception reaches the catch below, and rows already sent stay unless the
                    // caller rolls the transaction back.
                    adapter.Update(data);
                }
            }
            catch (Exception error)
            {
                // The whole exception is logged and then kept as InnerException, so the cause
                // survives in both places.
                Log.ErrorFormat("Ошибка при сохранении данных у пользователя в таблице user_project_role_link - {0}", error);
                throw new DataMappingException("Неудалось сохранить роли пользователю.", error);
            }
        }

        /// <summary>
        /// Сохраняет коллекцию пользователей к роли в таблице user_project_role_link
        /// </summary>
        /// <param name="users">Коллекция пользователей</param>
        /// <param name="transaction">Активная транзакция</param>
        public void InsertUserRoles(IDictionary<Guid, ProjectGroupUserRole> users, IDbTransaction transaction)
        {
            // This is the same statement, parameters, mapping and adapter flow as the list
            // overload; only the source of the rows differs.
            StringBuilder sqlText = new StringBuilder();
            sqlText.Append(StringTable.InsertUserProjectRoleLink());
            sqlText.Append(StringTable.UserProjectRoleLinkColumns());
            sqlText.Append(StringTable.ValuesKeyword());
            sqlText.Append(StringTable.UserProjectRoleLinkValues());

            try
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.CommandText = sqlText.ToString();
                    command.Transaction = transaction;

                    ProjectGroupUserRoleDataSet data = new ProjectGroupUserRoleDataSet();

                    // Each dictionary entry becomes one row keyed by its user, so this overload
                    // links many users but only one role and group per user. For example, three
                    // entries give three inserts.
                    foreach (KeyValuePair<Guid, ProjectGroupUserRole> user in users)
                    {
                        ProjectGroupUserRoleDataSet.ProjectGroupUserRoleRow row = data.UserProjectRoleLink.NewUserProjectRoleLinkRow();
                        row.user_id = user.Key;
                        row.role_id = user.Value.Role.Id;
                        row.project_group_id = user.Value.ProjectGroup.Id;
                        data.UserProjectRoleLink.AddUserProjectRoleLinkRow(row);
                    }

                    IDbDataAdapter adapter = DatabaseHelpers.CreateAdapter(Connection);
                    DatabaseHelpers.AddSizedParameter(command, StringTable.ProjectGroupIdParameter(), DbType.Int32, 0, StringTable.ProjectGroupIdColumn());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.RoleIdParameter(), DbType.Int32, 0, StringTable.RoleIdColumn());
                    DatabaseHelpers.AddSizedParameter(command, StringTable.CachedString754(), DbType.Guid, 0, StringTable.UserIdColumn());

                    adapter.TableMappings.Clear();
                    adapter.TableMappings.Add(StringTable.DefaultTable(), StringTable.UserProjectRoleLinkTable());
                    adapter.InsertCommand = command;
                    adapter.Update(data);
                }
            }
            catch (Exception error)
            {
                Log.ErrorFormat("Ошибка при сохранении данных у пользователя в таблице user_project_role_link - {0}", error);
                throw new DataMappingException("Неудалось сохранить роли пользователю.", error);
            }
        }

        /// <summary>
        /// Возвращает список пользователей, для которых есть роли.
        /// </summary>
        /// <param name="id">Id роли</param>
        /// <returns>Коллекция пользователей</returns>
        public IList<User> GetUsersWithRoles(Int32 id)
        {
            // This is a ten-fragment query body plus an id filter. GetUserRolesByUser uses the
            // same body with a user filter, so both fill UserProjectRoleLink2 and must agree on
            // its columns.
            StringBuilder sqlText = new StringBuilder();
            sqlText.Append(StringTable.Select());
            sqlText.Append(StringTable.UserRolesQueryPart1());
            sqlText.Append(StringTable.UserRolesQueryPart2());
            sqlText.Append(StringTable.UserRolesQueryPart3());
            sqlText.Append(StringTable.UserRolesQueryPart4());
            sqlText.Append(StringTable.UserRolesQueryPart5());
            sqlText.Append(StringTable.UserRolesQueryPart6());
            sqlText.Append(StringTable.UserRolesQueryPart7());
            sqlText.Append(StringTable.UserRolesQueryPart8());
            sqlText.Append(StringTable.UserRolesQueryPart9());
            sqlText.Append(StringTable.UserRolesQueryPart10());
            sqlText.Append(StringTable.UserRolesWhereById());
            List<User> list = new List<User>();
            try
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.CommandText = sqlText.ToString();
                    ProjectGroupUserRoleDataSet data = new ProjectGroupUserRoleDataSet();
                    IDbDataAdapter adapter = DatabaseHelpers.CreateAdapter(Connection);
                    adapter.SelectCommand = command;
                    // The id argument is bound under the access level parameter name, which must
                    // be the name the filter fragment expects.
                    DatabaseHelpers.AddParameter(command, StringTable.AccessLevelParameter(), id);
                    // Results go into UserProjectRoleLink2 through this mapping, not into the link
                    // table that the inserts use.
                    adapter.TableMappings.Add(StringTable.DefaultTable(), StringTable.UserProjectRoleLink2Table());
                    adapter.Fill(data);
                    if (data.UserProjectRoleLink2.Count > 0)
                    {
                        // Rows are grouped per user: a User is created the first time its user_id
                        // appears, and later rows only add roles. For example, rows (A, group 1),
                        // (A, group 2) and (B, group 1) give two users: A with two roles and B
                        // with one. Each lookup scans the list, so the work grows with users times
                        // rows.
                        foreach (ProjectGroupUserRoleDataSet.ProjectGroupUserRoleRecord row in data.UserProjectRoleLink2)
                        {
                            if (!list.Any(u => u.Id == row.user_id))
                                list.Add(new User { Id = row.user_id, Login = row.user_login, UserRoles = new List<ProjectGroupUserRole>() });

                            // The Role built here gets only AccessLevel and Title, and its Id is
                            // left unset. The User gets only Id, Login and this role list.
                            list.FirstOrDefault(u => u.Id == row.user_id).UserRoles.Add(new ProjectGroupUserRole
                            {
                                ProjectGroup = new ProjectGroup { Id = row.project_group_id, Title = row.project_group_title },
                                Role = new Role
                                {
                                    AccessLevel = row.access_level,
                                    Title = row.role_title
                                }
                            });
                        }

                        return list;
                    }
                    // An empty result counts as a failure. This exception is caught just below and
                    // reaches the caller as DataMappingException, never as an empty list.
                    throw new Exception("В таблице user_project_role_link нет данных. Загрузка данных - false");
                }
            }
            catch (Exception error)
            {
                Log.ErrorFormat("Ошибка при загрузке данных у пользователя в таблице user_project_role_link - {0}", error);
                throw new DataMappingException("Неудалось загрузить данные.", error);
            }
        }

        /// <summary>
        /// Возвращает роли пользователя в группах проектов.
        /// Если записей нет, то возвращает null
        /// </summary>
        public IList<ProjectGroupUserRole> GetUserRolesByUser(Guid userId)
        {
            StringBuilder sqlText = new StringBuilder();
            sqlText.Append(StringTable.Select());
            sqlText.Append(StringTable.UserRolesQueryPart1());
            sqlText.Append(StringTable.UserRolesQueryPart2());
            sqlText.Append(StringTable.UserRolesQueryPart3());
            sqlText.Append(StringTable.UserRolesQueryPart4());
            sqlText.Append(StringTable.UserRolesQueryPart5());
            sqlText.Append(StringTable.UserRolesQueryPart6());
            sqlText.Append(StringTable.UserRolesQueryPart7());
            sqlText.Append(StringTable.UserRolesQueryPart8());
            sqlText.Append(StringTable.UserRolesQueryPart9());
            sqlText.Append(StringTable.UserRolesQueryPart10());
            sqlText.Append(StringTable.UserRolesWhereByUserId());
            List<ProjectGroupUserRole> list = new List<ProjectGroupUserRole>();
            try
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.CommandText = sqlText.ToString();
                    ProjectGroupUserRoleDataSet data = new ProjectGroupUserRoleDataSet();
                    IDbDataAdapter adapter = DatabaseHelpers.CreateAdapter(Connection);
                    adapter.SelectCommand = command;
                    // The user id is the only parameter, and its name must match the one in the
                    // user filter fragment.
                    DatabaseHelpers.AddParameter(command, StringTable.UserIdParameter(), userId);
                    adapter.TableMappings.Add(StringTable.DefaultTable(), StringTable.UserProjectRoleLink2Table());
                    adapter.Fill(data);
                    if (data.UserProjectRoleLink2.Count > 0)
                    {
                        foreach (ProjectGroupUserRoleDataSet.ProjectGroupUserRoleRecord row in data.UserProjectRoleLink2)
                        {
                            // Each record becomes its own link; no grouping is needed because
                            // every row belongs to the one user. As above, Role carries only
                            // AccessLevel and Title.
                            ProjectGroupUserRole link = new ProjectGroupUserRole { ProjectGroup = new ProjectGroup { Id = row.project_group_id, Title = row.project_group_title }, Role = new Role { AccessLevel = row.access_level, Title = row.role_title } };
                            list.Add(link);
                        }

                        return list;
                    }
                    // When there are no rows the method returns null rather than an empty list, so
                    // callers must check for null before iterating.
                    return null;
                }
            }
            catch (Exception error)
            {
                Log.ErrorFormat("Ошибка при загрузке данных у пользователя в таблице user_project_role_link - {0}", error);
                throw new DataMappingException("Неудалось загрузить данные.", error);
            }
        }

        /// <summary>
        /// Удаляет коллекцию данных в таблице user_project_role_link
        /// </summary>
        /// <param name="projectGroupId">Id группы проектов</param>
        /// <param name="userId">Id пользователя</param>
        /// <param name="roleId">Id роли</param>
        public void UpdateUserRole(int projectGroupId, Guid userId, int roleId)
        {
            // The statement is one head fragment plus two condition fragments. It runs through
            // ExecuteNonQuery, the affected-row count is ignored, and no transaction is set on
            // this command.
            StringBuilder sqlText = new StringBuilder();
            sqlText.Append(StringTable.DeleteFromUserProjectRoleLink());
            sqlText.Append(StringTable.DeleteUserRoleCondition1());
            sqlText.Append(StringTable.DeleteUserRoleCondition2());
            try
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.CommandText = sqlText.ToString();
                    // The three parameter names come from StringTable and must match the ones used
                    // in the condition fragments.
                    DatabaseHelpers.AddParameter(command, StringTable.LinkRoleIdParameter(), roleId);
                    DatabaseHelpers.AddParameter(command, StringTable.LinkProjectGroupIdParameter(), projectGroupId);
                    DatabaseHelpers.AddParameter(command, StringTable.UserIdParameter(), userId);
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception error)
            {
                Log.ErrorFormat("Ошибка при удалении данных у пользователя в таблице user_project_role_link - {0}", error);
                throw new DataMappingException("Ошибка при обновлении данных у пользователя.", error);
            }
        }

        #endregion

        public void ReplaceUserRoles(Guid userId, IList<ProjectGroupUserRole> userRoles, IDbTransaction transaction)
        {
        }

        /// <summary>
        /// Удаляет данные по id из таблицы user_project_role_link
        /// </summary>
        /// <param name="id">Id группы проектов</param>
        /// <param name="transaction">Активная транзакция</param>
        public void DeleteUserRolesByProjectGroup(Int32 id, IDbTransaction transaction)
        {
            // This is a single prebuilt statement bound only by the project group id and run
            // inside the caller's transaction.
            string sqlText = StringTable.DeleteUserRolesByProjectGroupSql();
            try
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.CommandText = sqlText;
                    command.Transaction = transaction;
                    DatabaseHelpers.AddParameter(command, StringTable.ProjectGroupIdParameter(), id);
                    // The affected-row count is ignored, so a group with no links completes
                    // without error.
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception error)
            {
                // Unlike the methods above, a failure here is wrapped without being logged.
                throw new DataMappingException("Ошибка при удалении данных у пользователя в таблице userRoleLink.", error);
            }
        }

        /// <summary>
        /// Удаляет данные по id из таблицы user_project_role_link
        /// </summary>
        /// <param name="id">Id пользователя</param>
        /// <param name="transaction">Активная транзакция</param>
        public void DeleteUserRolesByUser(Guid id, IDbTransaction transaction)
        {
            // Links are selected by user id under the same parameter name the inserts use. Calling
            // this and then InsertUserRoles under one transaction lets a user's roles be replaced
            // as a single unit.
            string sqlText = StringTable.DeleteUserRolesByUserSql();
            try
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.CommandText = sqlText;
                    command.Transaction = transaction;
                    DatabaseHelpers.AddParameter(command, StringTable.CachedString754(), id);
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception error)
            {
                throw new DataMappingException("Ошибка при удалении данных у пользователя в таблице userRoleLink.", error);
            }
        }
    }
}
