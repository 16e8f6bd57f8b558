/*
 * Manages the ProjectGroupUserRole link table, which ties a user to a project group with a role.
 * The insert methods stage rows in a typed ProjectGroupDS and hand them to a data adapter, whose
 * Update runs the parameterised INSERT once per staged row inside the caller's transaction. The
 * read methods join the links with ProjectGroup, UserList and Role, fill the
 * ProjectGroupUserAccess table and rebuild domain objects from its rows. Updates and deletes run
 * single parameterised statements directly, and failures are rethrown as DAOException.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

using log4net;

using GARTARO.Data.CS;
using OBVEVO.Data;
using GARTARO.Data.CS.UserPermission.DAO.Datasets;
using GARTARO.Domain;

namespace DataAccess
{
	class ProjectGroupUserRoleDao : DaoBase
	{
		#region Ссылки на зависимости
		
		private static readonly ILog log = LogManager.GetLogger(typeof(ProjectGroupUserRoleDao));
		
		#endregion
		
		public ProjectGroupUserRoleDao(IDbConnection conn)
			: base(conn)
		{
		}

		/// <summary>
		/// Inserts one link per list entry, all for the same userId. Only the ProjectGroup and Role
		/// Ids of each entry are read, so both objects must be set. The caller owns the
		/// transaction, so these inserts belong to the caller's unit of work and are committed or
		/// rolled back with it.
		/// </summary>
		public void InsertUserRoles(Guid userId, IList<ProjectGroupUserRole> projectGroupUserRoleList, IDbTransaction transaction)
		{
			var sbCommand = new StringBuilder();

			sbCommand.Append("INSERT INTO ProjectGroupUserRole ");
			sbCommand.Append("(project_group_id, role_id, user_id) ");
			sbCommand.Append("VALUES ");
			sbCommand.Append("(@project_group_id, @role_id, @user_id)");

			try
			{
				using (var cmd = connection.CreateCommand())
				{
					cmd.CommandText = sbCommand.ToString();
					cmd.Transaction = transaction;

					var ds = new ProjectGroupDS();
					foreach (var userRole in projectGroupUserRoleList)
					{
						// Rows created and added here have the Added state, which is what makes
						// the adapter's Update send them through InsertCommand. An empty list
						// stages nothing, so nothing is inserted.
						var lRow = ds.ProjectGroupUserRole.NewProjectGroupUserRoleRow();
						lRow.project_group_id = userRole.ProjectGroup.Id;
						lRow.role_id = userRole.Role.Id;
						lRow.user_id = userId;
						ds.ProjectGroupUserRole.AddProjectGroupUserRoleRow(lRow);
					}

					var selector = Common.CreateDataAdapter(connection);
					// Each parameter is paired with the same-named column of the staged table, so
					// the adapter copies that row's value into it before each INSERT.
					Common.AddParameterWithSize(cmd, "@project_group_id", DbType.Int32, 0, "project_group_id");
					Common.AddParameterWithSize(cmd, "@role_id", DbType.Int32, 0, "role_id");
					Common.AddParameterWithSize(cmd, "@user_id", DbType.Guid, 0, "user_id");

					selector.TableMappings.Clear();
					// Update on the whole DataSet works on the table mapped from "Table", so this
					// mapping points it at the staged ProjectGroupUserRole rows.
					selector.TableMappings.Add("Table", "ProjectGroupUserRole");
					selector.InsertCommand = cmd;
					selector.Update(ds);
				}
			}
			catch (Exception ex)
			{
				log.ErrorFormat("Ошибка создания связей пользователя и рабочих групп: {0}", ex);
				throw new DAOException("Ошибка создания связей пользователя и рабочих групп", ex);
			}
		}
		

		/// <summary>
		/// Works like InsertUserRoles, but each dictionary entry supplies its own user: the key is
		/// the user id and the value gives the group and role. Because keys are unique, one call
		/// inserts at most one link per user. For example, {u1: (g5, r2), u2: (g5, r3)} yields two
		/// rows for group 5.
		/// </summary>
		public void InsertUserRolesByUser(IDictionary<Guid, ProjectGroupUserRole> consortiumUsers, IDbTransaction transaction)
		{
			var sbCommand = new StringBuilder();

			sbCommand.Append("INSERT INTO ProjectGroupUserRole ");
			sbCommand.Append("(project_group_id, role_id, user_id) ");
			sbCommand.Append("VALUES ");
			sbCommand.Append("(@project_group_id, @role_id, @user_id)");

			try
			{
				using (var cmd = connection.CreateCommand())
				{
					cmd.CommandText = sbCommand.ToString();
					cmd.Transaction = transaction;

					var ds = new ProjectGroupDS();
					foreach (var userRole in consortiumUsers)
					{
						var lRow = ds.ProjectGroupUserRole.NewProjectGroupUserRoleRow();
						lRow.user_id = userRole.Key;
						lRow.role_id = userRole.Value.Role.Id;
						lRow.project_group_id = userRole.Value.ProjectGroup.Id;
						ds.ProjectGroupUserRole.AddProjectGroupUserRoleRow(lRow);
					}

					var selector = Common.CreateDataAdapter(connection);
					Common.AddParameterWithSize(cmd, "@project_group_id", DbType.Int32, 0, "project_group_id");
					Common.AddParameterWithSize(cmd, "@role_id", DbType.Int32, 0, "role_id");
					Common.AddParameterWithSize(cmd, "@user_id", DbType.Guid, 0, "user_id");

					selector.TableMappings.Clear();
					selector.TableMappings.Add("Table", "ProjectGroupUserRole");
					selector.InsertCommand = cmd;
					selector.Update(ds);
				}
			}
			catch (Exception ex)
			{
				log.ErrorFormat("Ошибка создания связей пользователя и рабочих групп: {0}", ex);
				throw new DAOException("Ошибка создания связей пользователя и рабочих групп", ex);
			}
		}

		
		/// <summary>
		/// Returns users who hold a role with the given access level and have no manager, each with
		/// the group links that matched. Rows are grouped by user id in first-seen order. For
		/// example, rows (u1,g1), (u1,g2), (u2,g1) produce u1 with two links and u2 with one. The
		/// rebuilt Role objects carry access level and title only, with no Id.
		/// </summary>
		public IList<User> GetUsersByAccessLevel(int accesslevel)
		{
			var sbCommand = new StringBuilder();

			sbCommand.Append("SELECT ");
			sbCommand.Append("P.project_group_id AS project_group_id, ");
			sbCommand.Append("P.title AS project_group_title, ");
			sbCommand.Append("U.login AS user_login, ");
			sbCommand.Append("U.user_id AS user_id, ");
			sbCommand.Append("R.access_level AS role_access_level, ");
			sbCommand.Append("R.title AS role_title ");
			sbCommand.Append("FROM ((( ");
			sbCommand.Append("ProjectGroupUserRole PGR INNER JOIN ProjectGroup P ON P.project_group_id = PGR.project_group_id) ");
			sbCommand.Append("LEFT JOIN UserList U ON U.user_id = PGR.user_id) ");
			sbCommand.Append("LEFT JOIN Role R ON R.role_id = PGR.role_id) ");
			// Because the WHERE tests R.access_level, link rows whose role was not found drop out
			// despite the LEFT JOIN.
			sbCommand.Append("WHERE R.access_level = @access_level AND U.manager_id IS NULL");

			var users = new List<User>();
			try
			{
				using (var cmd = connection.CreateCommand())
				{
					cmd.CommandText = sbCommand.ToString();

					var ds = new ProjectGroupDS();
					var selector = Common.CreateDataAdapter(connection);
					selector.SelectCommand = cmd;

					Common.AddParameter(cmd, "@access_level", accesslevel);

					// This is mapped to ProjectGroupUserAccess, the typed table whose columns are
					// read under the same names as the SELECT aliases.
					selector.TableMappings.Add("Table", "ProjectGroupUserAccess");
					selector.Fill(ds);

					if (ds.ProjectGroupUserAccess.Count > 0)
					{
						foreach (ProjectGroupDS.ProjectGroupUserAccessRow dac in ds.ProjectGroupUserAccess)
						{
							if (!users.Any(x => x.Id == dac.user_id))
							{
								users.Add(new User
								{
									Id = dac.user_id,
									Login = dac.user_login,
									UserRoles = new List<ProjectGroupUserRole>()
								});
							}
							users.FirstOrDefault(x => x.Id == dac.user_id)
								.UserRoles.Add(new ProjectGroupUserRole
								               	{
								               		ProjectGroup = new ProjectGroup
								               		               	{
								               		               		Id = dac.project_group_id,
								               		               		Title = dac.project_group_title
								               		               	},
								               		Role = new Role
								               		       	{
								               					AccessLevel = dac.role_access_level,
								               		       		Title = dac.role_title
								               		       	}
								               	});
						}
						return users;
					}
					
					// With no matching rows this throws, and the method's own catch turns that
					// into a DAOException, so callers never receive an empty list.
					throw new Exception("Нет связи пользователя с рабочими группами");
				}
			}
			catch (Exception ex)
			{
				log.ErrorFormat("Ошибка при получении связи пользователя с рабочими группами: {0}", ex);
				throw new DAOException("Ошибка при получении связи пользователя с рабочими группами", ex);
			}
		}
		

		/// <summary>
		/// Lists every group link of one user, with the group id and title and the role access
		/// level and title. Unlike GetUsersByAccessLevel, it returns null rather than throwing when
		/// the user has no links.
		/// </summary>
		public IList<ProjectGroupUserRole> GetUserRoles(Guid userId)
		{
			var sbCommand = new StringBuilder();

			sbCommand.Append("SELECT ");
			sbCommand.Append("P.project_group_id AS project_group_id, ");
			sbCommand.Append("P.title AS project_group_title, ");
			sbCommand.Append("U.login AS user_login, ");
			sbCommand.Append("U.user_id AS user_id, ");
			sbCommand.Append("R.access_level AS role_access_level, ");
			sbCommand.Append("R.title AS role_title ");
			sbCommand.Append("FROM ((( ");
			sbCommand.Append("ProjectGroupUserRole PGR INNER JOIN ProjectGroup P ON P.project_group_id = PGR.project_group_id) ");
			sbCommand.Append("LEFT JOIN UserList U ON U.user_id = PGR.user_id) ");
			sbCommand.Append("LEFT JOIN Role R ON R.role_id = PGR.role_id) ");
			sbCommand.Append("WHERE U.user_id = @userId");

			var userRoles = new List<ProjectGroupUserRole>();
			try
			{
				using (var cmd = connection.CreateCommand())
				{
					cmd.CommandText = sbCommand.ToString();

					var ds = new ProjectGroupDS();
					var selector = Common.CreateDataAdapter(connection);
					selector.SelectCommand = cmd;

					Common.AddParameter(cmd, "@userId", userId);

					selector.TableMappings.Add("Table", "ProjectGroupUserAccess");
					selector.Fill(ds);

					if (ds.ProjectGroupUserAccess.Count > 0)
					{
						foreach (ProjectGroupDS.ProjectGroupUserAccessRow dac in ds.ProjectGroupUserAccess)
						{
							var userRole = new ProjectGroupUserRole
							{
								ProjectGroup = new ProjectGroup
								               	{
								               		Id = dac.project_group_id,
								               		Title = dac.project_group_title
								               	},
								Role = new Role
								       	{
											AccessLevel = dac.role_access_level,
								       		Title = dac.role_title
								       	}
							};
							userRoles.Add(userRole);
						}
						return userRoles;
					}

					return null;
				}
			}
			catch (Exception ex)
			{
				log.ErrorFormat("Ошибка при получении связи пользователя с рабочими группами: {0}", ex);
				throw new DAOException("Ошибка при получении связи пользователя с рабочими группами", ex);
			}
		}

		/// <summary>
		/// Changes the role of the link identified by group and user. If no such link exists, the
		/// UPDATE affects no rows and no error is raised.
		/// </summary>
		public void UpdateUserRole(int projectGroupId, Guid userId, int roleId)
		{
			var sbCommand =
				new StringBuilder();

			sbCommand.Append("UPDATE ProjectGroupUserRole SET ");
			sbCommand.Append("role_id = @roleId ");
			sbCommand.Append("WHERE project_group_id = @projectGroupId AND user_id = @userId");

			try
			{
				using (var cmd = connection.CreateCommand())
				{
					cmd.CommandText = sbCommand.ToString();

					Common.AddParameter(cmd, "@roleId", roleId);
					Common.AddParameter(cmd, "@projectGroupId", projectGroupId);
					Common.AddParameter(cmd, "@userId", userId);

					cmd.ExecuteNonQuery();
				}
			}
			catch (Exception ex)
			{
				log.ErrorFormat("Ошибка при обновлении данных о роли пользователя в рабочей группе: {0}", ex);
				throw new DAOException("Ошибка при обновлении данных о роли пользователя в рабочей группе", ex);
			}
		}

		public void RemoveUserRoles(Guid userId, IList<ProjectGroupUserRole> projectGroupUserRoleList,
		                                       IDbTransaction transaction)
		{
		}

		/// <summary>
		/// Removes every link row of the given group, for all users, in one statement inside the
		/// caller's transaction.
		/// </summary>
		public void DeleteRolesByProjectGroup(int projectGroupId, IDbTransaction transaction)
		{
			string command = "DELETE FROM ProjectGroupUserRole WHERE project_group_id = @project_group_id";
			try
			{
				using (var cmd = connection.CreateCommand())
				{
					cmd.CommandText = command;
					cmd.Transaction = transaction;	

					Common.AddParameter(cmd, "@project_group_id", projectGroupId);

					cmd.ExecuteNonQuery();
				}
			}
			catch (Exception ex)
			{
				throw new DAOException("Произошла ошибка при удалении ролей пользователей в рабочей группе", ex);
			}
		}

		/// <summary>
		/// Removes every link row of the given user, across all groups, in one statement inside the
		/// caller's transaction.
		/// </summary>
		public void DeleteRolesByUser(Guid userId, IDbTransaction transaction)
		{
			const string command = "DELETE FROM ProjectGroupUserRole WHERE user_id = @user_id";
			try
			{
				using (var cmd = connection.CreateCommand())
				{
					cmd.CommandText = command;
					cmd.Transaction = transaction;

					Common.AddParameter(cmd, "@user_id", userId);

					cmd.ExecuteNonQuery();
				}
			}
			catch (Exception ex)
			{
				throw new DAOException("Произошла ошибка при удалении ролей пользователей в рабочей группе", ex);
			}
		}
	}
}
