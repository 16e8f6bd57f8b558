/*
 * Reads every row of the Role table into a list of Role domain objects. GetRoles builds a
 * dialect-specific SELECT on the DAO's connection, fills a typed RoleDS through a
 * provider-specific data adapter and copies each row's four columns into a Role.
 */
using System;
using System.Collections.Generic;
using System.Data;

using log4net;

using GARTARO.Data.CS;
using OBVEVO.Data;
using GARTARO.Domain;
using DataAccess;

using System.Text;

namespace AccountCreation
{
	class RoleDao : DaoBase
	{
		#region Ссылки на зависимости
		
		private static readonly ILog log = LogManager.GetLogger(typeof(RoleDao));
		
		#endregion
		
		public RoleDao(IDbConnection conn)
			: base(conn)
		{
		}

		public IList<Role> GetRoles()
		{
			var sbCommand = new StringBuilder();

			sbCommand.Append("SELECT ");

			// PostgreSQL connections get bare identifiers, while any other provider gets
			// bracket-quoted column and table names.
			if (Common.IsNpgsqlConnection(connection))
			{
				sbCommand.Append("role_id, ");
				sbCommand.Append("access_level, ");
				sbCommand.Append("title, ");
				sbCommand.Append("description ");
				sbCommand.Append("FROM Role");
			}
			else
			{
				sbCommand.Append("[role_id], ");
				sbCommand.Append("[access_level], ");
				sbCommand.Append("[title], ");
				sbCommand.Append("[description] ");
				sbCommand.Append("FROM [Role]");
			}
			try
			{
				using (var cmd = connection.CreateCommand())
				{
					cmd.CommandText = sbCommand.ToString();

					var ds = new RoleDS();
					var selector = Common.CreateDataAdapter(connection);
					selector.SelectCommand = cmd;
					// The adapter names its first result set "Table", so this mapping makes Fill
					// load the rows into the typed ds.Role table rather than into a new table.
					selector.TableMappings.Add("Table", "Role");
					selector.Fill(ds);

					var roleList = new List<Role>();
					if (ds.Role.Count > 0)
					{
						foreach (RoleDS.RoleRow dar in ds.Role)
						{
							roleList.Add(new Role
							{
								Id = dar.role_id,
								AccessLevel = dar.access_level,
								Title = dar.title,
								Description = dar.description
							});
						}
					}
					return roleList;
				}
			}
			catch (Exception ex)
			{
				log.DebugFormat("Ошибка при получении списка уровней доступа", ex);
				// Any failure, whether building the command, filling or reading rows, reaches
				// callers as a DAOException wrapping the original exception.
				throw new DAOException("Ошибка при получении списка уровней доступа", ex);
			}
		}
	}
}
