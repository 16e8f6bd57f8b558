/*
 * Reads and writes rows of the UserList table and turns them into User objects. Queries build
 * their column list through UserMapping.BuildColumnList, choosing bare names for PostgreSQL and
 * bracketed names otherwise. They fill a typed UserDS through a data adapter and convert each row
 * with the ToUser extension. Inserts, updates and deletes run single parameterised statements, and
 * failures are rethrown as DAOException.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using GARTARO.Data.CS;
using GARTARO.Domain;
using OBVEVO.Data;
using DataAccess;
using log4net;

namespace DebtorAccounts
{
	class UserDao : DaoBase
	{
		#region Ссылки на зависимости
		
		private static readonly ILog log = LogManager.GetLogger(typeof(UserDao));
		
		#endregion

		
		public UserDao(IDbConnection conn)
			: base(conn)
		{
		}

		public Guid InsertUser(User user, IDbTransaction transaction)
		{
			var userId = Guid.NewGuid();

			var sbCommand = new StringBuilder();

			sbCommand.Append("INSERT INTO ");
			sbCommand.Append("UserList (");
			// The second argument is true when the user has no manager, which makes
			// BuildColumnList leave out manager_id. The VALUES list below skips @manager_id under
			// the same test, so both lists keep the same length and order. For example, a
			// Guid.Empty manager gives eight columns and eight values, and any other manager gives
			// nine.
			sbCommand.Append(UserMapping.BuildColumnList(Common.IsNpgsqlConnection(connection), user.ManagerId == Guid.Empty));
			sbCommand.Append(") VALUES (");
			sbCommand.Append("@user_id, ");
			if (user.ManagerId != Guid.Empty)
			{
				sbCommand.Append("@manager_id, ");
			}
			// These placeholders follow the column order login, password, fullname, accesslevel,
			// position, email, notify_about_task, because values are matched to columns by
			// position.
			sbCommand.Append("@title, @password, @fullname, ");
			sbCommand.Append("@access_level, @position, @email, @notify_about_task");
			sbCommand.Append(")");

			try
			{
				using (var cmd = connection.CreateCommand())
				{
					cmd.Transaction = transaction;
					cmd.CommandText = sbCommand.ToString();

					// Parameters are added in the same order as their placeholders appear.
					Common.AddParameter(cmd, "@user_id", userId);
					if (user.ManagerId != Guid.Empty)
					{
						Common.AddParameter(cmd, "@manager_id", user.ManagerId);
					}
					Common.AddParameter(cmd, "@title", user.Login);
					Common.AddParameter(cmd, "@password", user.Password);
					Common.AddParameter(cmd, "@fullname", user.FullName);
					Common.AddParameter(cmd, "@access_level", 1);
					Common.AddParameter(cmd, "@position", user.Position);
					Common.AddParameter(cmd, "@email", user.Email);
					Common.AddParameter(cmd, "@notify_about_task", user.NotifyAboutTask);

					cmd.ExecuteNonQuery();
					return userId;
				}
			}
			catch (Exception ex)
			{
				log.ErrorFormat("Ошибка при создании нового пользователя: {0},\r\n{1}", user.Login, ex);
				throw new DAOException("Ошибка при создании нового пользователя", ex);
			}
		}

		/// <summary>
		/// Returns the matching user, or null when no row has this id; only the first row of the
		/// result is converted.
		/// </summary>
		public User GetUserById(Guid id)
		{
			try
			{
				var sbCommand = new StringBuilder();
				sbCommand.Append("SELECT ");
				sbCommand.Append(UserMapping.BuildColumnList(Common.IsNpgsqlConnection(connection)));
				sbCommand.Append(" FROM UserList ");
				sbCommand.Append("WHERE user_id = @id");

				using (var cmd = connection.CreateCommand())
				{
					cmd.CommandText = sbCommand.ToString();

					Common.AddParameter(cmd, "@id", id);

					var ds = new UserDS();
					var selector = Common.CreateDataAdapter(connection);
					selector.SelectCommand = cmd;
					selector.TableMappings.Add("Table", "User");
					selector.Fill(ds);

					if (ds.User.Count > 0)
					{
						return ds.User[0].ToUser();
					}

					return null;
				}
			}
			catch (Exception ex)
			{
				throw new DAOException("Ошибка при получении пользователя по его идентификатору", ex);
			}
		}

		/// <summary>
		/// Works the same as GetUserById but matches on login; if several rows share the login,
		/// only the first returned is converted.
		/// </summary>
		public User GetUserByLogin(string login)
		{
			try
			{
				var sbCommand = new StringBuilder();
				sbCommand.Append("SELECT ");
				sbCommand.Append(UserMapping.BuildColumnList(Common.IsNpgsqlConnection(connection)));
				sbCommand.Append(" FROM UserList ");
				sbCommand.Append("WHERE login = @login");

				using (var cmd = connection.CreateCommand())
				{
					cmd.CommandText = sbCommand.ToString();

					Common.AddParameter(cmd, "@login", login);

					var ds = new UserDS();
					var selector = Common.CreateDataAdapter(connection);
					selector.SelectCommand = cmd;
					selector.TableMappings.Add("Table", "User");
					selector.Fill(ds);

					if (ds.User.Count > 0)
					{
						return ds.User[0].ToUser();
					}

					return null;
				}
			}
			catch (Exception ex)
			{
				throw new DAOException("Ошибка при получении пользователя по его логину", ex);
			}
		}

		/// <summary>
		/// Returns users without a manager; an empty result gives an empty list, not null.
		/// </summary>
		public IList<User> GetTopLevelUsers()
		{
			var sbCommand = new StringBuilder();

			sbCommand.Append("SELECT ");
			sbCommand.Append(UserMapping.BuildColumnList(Common.IsNpgsqlConnection(connection)));
			sbCommand.Append(" FROM UserList ");
			sbCommand.Append("WHERE UserList.manager_id IS NULL");

			try
			{
				using (var cmd = connection.CreateCommand())
				{
					cmd.CommandText = sbCommand.ToString();

					var ds = new UserDS();
					var selector = Common.CreateDataAdapter(connection);
					selector.SelectCommand = cmd;
					selector.TableMappings.Add("Table", "User");
					selector.Fill(ds);

					var users = new List<User>();
					if (ds.User.Count > 0)
					{
						foreach (UserDS.UserRow dau in ds.User)
						{
							users.Add(dau.ToUser());
						}
					}
					return users;
				}
			}
			catch (Exception ex)
			{
				throw new DAOException("Ошибка при получении списка пользователей", ex);
			}
		}

		/// <summary>
		/// Returns users whose manager_id equals masterId. Passing Guid.Empty does not match rows
		/// with a NULL manager, because NULL never equals a value.
		/// </summary>
		public IList<User> GetUsersByManager(Guid masterId)
		{
			var sbCommand = new StringBuilder();

			sbCommand.Append("SELECT ");
			sbCommand.Append(UserMapping.BuildColumnList(Common.IsNpgsqlConnection(connection)));
			sbCommand.Append(" FROM UserList ");
			sbCommand.Append("WHERE UserList.manager_id = @manager_id");

			try
			{
				using (var cmd = connection.CreateCommand())
				{
					cmd.CommandText = sbCommand.ToString();

					var ds = new UserDS();
					var selector = Common.CreateDataAdapter(connection);
					selector.SelectCommand = cmd;
					Common.AddParameter(cmd, "@manager_id", masterId);
					selector.TableMappings.Add("Table", "User");
					selector.Fill(ds);

					var users = new List<User>();
					if (ds.User.Count > 0)
					{
						foreach (UserDS.UserRow dau in ds.User)
						{
							users.Add(dau.ToUser());
						}
					}
					return users;
				}
			}
			catch (Exception ex)
			{
				throw new DAOException("Ошибка при получении списка пользователей", ex);
			}
		}

        /// <summary>
        /// Returns users linked to any role of access level 1, reading the UserList columns under
        /// the UL alias. A user with several such links appears once per link, because nothing
        /// collapses the joined rows.
        /// </summary>
        public IList<User> GetAdministrators()
		{
			var sbCommand = new StringBuilder();

			sbCommand.Append("SELECT ");
			
			if(Common.IsNpgsqlConnection(connection))
			{
                sbCommand.Append("UL.user_id, ");
				sbCommand.Append("UL.manager_id, ");
				sbCommand.Append("UL.login, ");
				sbCommand.Append("UL.password, ");
				sbCommand.Append("UL.fullname, ");
				sbCommand.Append("UL.position, ");
				sbCommand.Append("UL.accesslevel, ");
				sbCommand.Append("UL.email, ");
				sbCommand.Append("UL.notify_about_task ");
			}
			else
			{
                sbCommand.Append("UL.[user_id], ");
				sbCommand.Append("UL.[manager_id], ");
				sbCommand.Append("UL.[login], ");
				sbCommand.Append("UL.[password], ");
				sbCommand.Append("UL.[fullname], ");
				sbCommand.Append("UL.[position], ");
				sbCommand.Append("UL.[accesslevel], ");
				sbCommand.Append("UL.[email], ");
				sbCommand.Append("UL.[notify_about_task] ");
			}
			
			sbCommand.Append("FROM ((UserList UL LEFT JOIN ProjectGroupUserRole PGUR ON PGUR.user_id = UL.user_id) ");
			sbCommand.Append("LEFT JOIN Role R ON R.role_id = PGUR.role_id) ");
			// Filtering on R.access_level keeps only users whose LEFT JOIN found a role, so users
			// with no links are excluded.
			sbCommand.Append("WHERE R.access_level = 1");

			try
			{
				using (var cmd = connection.CreateCommand())
				{
					cmd.CommandText = sbCommand.ToString();

					var ds = new UserDS();
					var selector = Common.CreateDataAdapter(connection);
					selector.SelectCommand = cmd;
					selector.TableMappings.Add("Table", "User");
					selector.Fill(ds);

					var users = new List<User>();
					if (ds.User.Count > 0)
					{
						foreach (UserDS.UserRow dau in ds.User)
						{
							users.Add(dau.ToUser());
						}
					}
					return users;
				}
			}
			catch (Exception ex)
			{
				throw new DAOException("Ошибка при получении списка пользователей", ex);
			}
		}
        
		/// <summary>
		/// Requires a transaction and throws ArgumentNullException before any SQL is built if it is
		/// missing. It overwrites login, password, fullname, position, email and the notification
		/// flag of the row with user.Id, leaving manager_id and accesslevel untouched. An unknown
		/// id updates nothing and raises no error.
		/// </summary>
		public void UpdateUser(User user, IDbTransaction transaction)
		{
			if (transaction == null)
			{
				throw new ArgumentNullException("transaction", 
					"Команда обновления данных пользователя должна выполнятся в транзакции");
			}

			var sbCommand = new StringBuilder();
			sbCommand.Append("UPDATE UserList SET ");
			if (Common.IsNpgsqlConnection(connection))
			{
				sbCommand.Append("login = @login, ");
				sbCommand.Append("password = @password, ");
				sbCommand.Append("fullname = @fullname, ");
				sbCommand.Append("position = @position, ");
				sbCommand.Append("email = @email, ");
				sbCommand.Append("notify_about_task = @notify_about_task ");
			}
			else
			{
				sbCommand.Append("[login] = @login, ");
				sbCommand.Append("[password] = @password, ");
				sbCommand.Append("[fullname] = @fullname, ");
				sbCommand.Append("[position] = @position, ");
				sbCommand.Append("[email] = @email, ");
				sbCommand.Append("[notify_about_task] = @notify_about_task ");
			}
			sbCommand.Append("WHERE user_id = @id");

			try
			{
				using (var cmd = connection.CreateCommand())
				{
					cmd.Transaction = transaction;
					cmd.CommandText = sbCommand.ToString();

					Common.AddParameter(cmd, "@login", user.Login);
					Common.AddParameter(cmd, "@password", user.Password);
					Common.AddParameter(cmd, "@fullname", user.FullName);
					Common.AddParameter(cmd, "@position", user.Position);
					Common.AddParameter(cmd, "@email", user.Email);
					Common.AddParameter(cmd, "@notify_about_task", user.NotifyAboutTask);
					Common.AddParameter(cmd, "@id", user.Id);

					cmd.ExecuteNonQuery();
				}
			}
			catch (Exception ex)
			{
				throw new DAOException("Ошибка при обновлении данных о пользователе", ex);
			}
		}

		/// <summary>
		/// Deletes only the UserList row of the given user inside the caller's transaction; link
		/// rows are removed separately by ProjectGroupUserRoleDao.DeleteRolesByUser.
		/// </summary>
		public void DeleteUser(Guid userId, IDbTransaction transaction)
		{
			const string command = "DELETE FROM UserList WHERE user_id = @user_id";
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
				throw new DAOException("Произошла ошибка при удалении пользователя", ex);
			}			
		}
	}
}
