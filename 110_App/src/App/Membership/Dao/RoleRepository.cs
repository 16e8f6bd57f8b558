/*
 * Loads every role from the database into Role objects, choosing between a PostgreSQL form and a
 * default form of the query. Rows pass through a typed RoleDataSet on the connection kept by
 * DbAccessBase, and any failure is logged at debug level and rethrown as DataMappingException.
 */
using System;
using System.Collections.Generic;
using System.Data;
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
    /// Данные в таблице roles
    /// </summary>
    internal class RoleRepository : DbAccessBase
    {
        private static readonly ILog Log = LogManager.GetLogger(typeof(RoleRepository));

        public RoleRepository(IDbConnection connection)
            : base(connection)
        {
        }

        #region IRoleModel

        /// <summary>
        /// Возвращает коллекцию ролей
        /// </summary>
        public IList<Role> GetRoles()
        {
            StringBuilder sqlText = new StringBuilder();
            sqlText.Append(StringTable.Select());
            // IsPostgres picks the dialect, and each branch appends five fragments after the
            // shared select keyword. Either branch must return the columns the loop reads: id,
            // access_level, title and description.
            if (DatabaseHelpers.IsPostgres(Connection))
            {
                sqlText.Append(StringTable.RolesQueryPostgres1());
                sqlText.Append(StringTable.RolesQueryPostgres2());
                sqlText.Append(StringTable.RolesQueryPostgres3());
                sqlText.Append(StringTable.RolesQueryPostgres4());
                sqlText.Append(StringTable.RolesQueryPostgres5());
            }
            else
            {
                sqlText.Append(StringTable.RolesQuery1());
                sqlText.Append(StringTable.RolesQuery2());
                sqlText.Append(StringTable.RolesQuery3());
                sqlText.Append(StringTable.RolesQuery4());
                sqlText.Append(StringTable.RolesQuery5());
            }
            
            try
            {
                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.CommandText = sqlText.ToString();
                    RoleDataSet data = new RoleDataSet();
                    IDbDataAdapter adapter = DatabaseHelpers.CreateAdapter(Connection);
                    adapter.SelectCommand = command;
                    // Routes the adapter's default result table into the dataset's Roles table,
                    // which the loop below reads.
                    adapter.TableMappings.Add(StringTable.DefaultTable(), StringTable.RolesTable());
                    adapter.Fill(data);
                    List<Role> list = new List<Role>();
                    // With no rows the list stays empty. An empty result is not an error here, and
                    // null is never returned.
                    if (data.Roles.Count > 0)
                    {
                        foreach (RoleDataSet.RoleRecord row in data.Roles)
                        {
                            list.Add(new Role { Id = row.id, AccessLevel = row.access_level, Title = row.title, Description = row.description });
                        }
                    }
                    return list;
                }
            }
            catch (Exception error)
            {
                Log.DebugFormat("Неудалось загрузить данные из таблицы ролей roles -{0}", error);
                throw new DataMappingException("Неудалось загрузить данные из таблицы ролей roles -{0}", error);
            }
        }

        #endregion
    }
}
