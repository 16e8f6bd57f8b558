/*
 * Data access for work groups (ProjectGroup rows) and for the ManagerProcedure rows linked to them
 * by project_group_id. It creates, reads, updates and deletes groups, counts and lists a group's
 * procedures, and moves a procedure to another group. Each method builds parameterized SQL in a
 * StringBuilder, runs it through a command created on the connection held by DaoBase, and wraps
 * any database failure in DAOException with the original as inner exception. Reads that return
 * whole groups fill the typed ProjectGroupDS dataset and map its rows to ProjectGroup objects,
 * turning a null title or description into an empty string. Insert and delete join a transaction
 * supplied by the caller, GetAllProjectGroups opens and commits its own, and the other methods set
 * no transaction on their commands.
 */
namespace BankStatementImport
{
    using GARTARO.Data.CS;
    using GARTARO.Domain;
    using DataAccess;
    using log4net;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;
    using System.Text;
    using Datasets = GARTARO.Data.CS.UserPermission.DAO.Datasets;

    /// <summary>
    /// Описывает методы доступа к данным рабочей группы.
    /// </summary>
    class ProjectGroupDao : DaoBase
    {
        /// <summary>
        /// Класс для логгирования приложения.
        /// </summary>
        private static readonly ILog m_Log = LogManager.GetLogger(typeof(ProjectGroupDao));

        /// <summary>
        /// Начинает описывать <see cref="ProjectGroupDao"/>.
        /// </summary>
        /// <param name="conn">Подключение к БД.</param>
        public ProjectGroupDao(IDbConnection conn) : base(conn)
        { }

        /// <summary>
        /// Вставляет данные в рабочую группу и возвращает её.
        /// </summary>
        /// <param name="title">Наименование рабочей группы</param>
        /// <param name="description">Описание рабочей группы</param>
        /// <param name="trans">Транзакция</param>
        /// <returns>Вставленная рабочая группа</returns>
        public ProjectGroup InsertProjectGroup(string title, string description, IDbTransaction trans)
        {
            // Validation runs before the try block, so a null or empty title surfaces as
            // ArgumentNullException rather than DAOException, and nothing is sent to the database.
            if (string.IsNullOrEmpty(title))
            {
                throw new ArgumentNullException("Не указано наименование рабочей группы");
            }

            // The identity is not part of the INSERT; it is read back by a second statement on the
            // same command.
            var sbQuery = new StringBuilder();
            sbQuery.Append("INSERT INTO ProjectGroup ");
            sbQuery.Append("(title, description) ");
            sbQuery.Append("VALUES ");
            sbQuery.Append("(@title, @description)");

            try
            {
                using (IDbCommand cmd = connection.CreateCommand())
                {
                    // Binding to the caller's transaction keeps the INSERT and the identity query
                    // below in the same unit of work, which the caller commits or rolls back.
                    cmd.Transaction = trans;
                    cmd.CommandText = sbQuery.ToString();
                    Common.AddParameter(cmd, "@title", title);
                    // A null or empty description is stored as an empty string, so the column
                    // always receives a non-null value from this method.
                    Common.AddParameter(cmd, "@description", string.IsNullOrEmpty(description) ? string.Empty : description);
                    cmd.ExecuteNonQuery();

                    // The same command object is reused for the identity query, so it runs on the
                    // same connection and transaction as the INSERT. The parameters left attached
                    // are not referenced by the new text.
                    if (Common.IsNpgsqlConnection(connection))
                    {
                        // lastval() returns the value most recently produced by a sequence in this
                        // session. The ::int cast makes the scalar an Int32 so the unboxing cast
                        // below succeeds.
                        cmd.CommandText = "SELECT lastval()::int";
                    }
                    else
                    {
                        // @@IDENTITY on the non-PostgreSQL path returns the last identity value
                        // generated on this connection.
                        cmd.CommandText = "SELECT @@IDENTITY";
                    }

                    var newID = (int)cmd.ExecuteScalar();

                    // The returned object carries the description as passed in, so a null argument
                    // stays null here although the row holds an empty string.
                    return new ProjectGroup 
                    { 
                        Id = newID, 
                        Title = title, 
                        Description = description 
                    };
                }
            }
            catch (Exception ex)
            {
                // The title, description and exception are logged before the exception is rethrown
                // wrapped, so the original is also kept as InnerException.
                m_Log.ErrorFormat("Ошибка при создании новой рабочей группы: {0}, {1}, {2}", title, description, ex);
                throw new DAOException("Ошибка при создании новой рабочей группы", ex);
            }
        }

        /// <summary>
        /// Получить рабочую группу по её идентификатору.
        /// </summary>
        /// <param name="id">Идентификатор рабочей группы.</param>
        /// <returns>Рабочая группа с заданным идентификатором.</returns>
        public ProjectGroup GetProjectGroupById(int id)
        {
            var sbQuery = new StringBuilder();
            sbQuery.Append("SELECT ");
            sbQuery.Append("project_group_id, ");
            sbQuery.Append("title, ");
            sbQuery.Append("description ");
            sbQuery.Append("FROM ProjectGroup ");
            sbQuery.Append("WHERE project_group_id = @projectGroupId");

            IDataReader dr = null;
            var laProjectGroups = new List<ProjectGroup>();
            try
            {
                using (var cmd = connection.CreateCommand())
                {
                    // The typed dataset supplies the ProjectGroup table, its typed rows and the
                    // null checks used in the mapping below.
                    var ds = new Datasets.ProjectGroupDS();
                    IDbDataAdapter da = Common.CreateDataAdapter(connection);

                    cmd.CommandText = sbQuery.ToString();
                    Common.AddParameter(cmd, "@projectGroupId", id);

                    da.SelectCommand = cmd;
                    // The adapter names its first result table "Table". Mapping it to
                    // "ProjectGroup" makes Fill load the rows into ds.ProjectGroup instead of a
                    // new untyped table.
                    da.TableMappings.Add("Table", "ProjectGroup");
                    da.Fill(ds);
                    if (ds.ProjectGroup.Count > 0)
                    {
                        foreach (Datasets.ProjectGroupDS.ProjectGroupRow row in ds.ProjectGroup)
                        {
                            // Each row is checked against the requested id again, so only exact
                            // matches are mapped.
                            if (row.project_group_id == id)
                            {
                                var dtoItem = new ProjectGroup
                                {
                                    Id = row.project_group_id,
                                    Title = row.IstitleNull() ? string.Empty : row.title,
                                    Description = row.IsdescriptionNull() ? string.Empty : row.description
                                };
                                laProjectGroups.Add(dtoItem);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                if (dr != null && !dr.IsClosed)
                {
                    dr.Close();
                }
                throw new DAOException("Ошибка при получении рабочей группы по её идентификатору", ex);
            }

            // Only the first mapped group is returned. When no row matches, the result is null
            // rather than an exception, so callers must check for null.
            if (laProjectGroups.Count > 0)
            {
                return laProjectGroups[0];
            }

            return null;
        }

        /// <summary>
        /// Получить рабочую группу по идентификатору процедуры.
        /// </summary>
        /// <param name="procedureId">Идентификатор процедуры</param>
        /// <returns>Рабочая группа</returns>
        public ProjectGroup GetProjectGroupByManagerProcedureId(Guid procedureId)
        {
            var sbQuery = new StringBuilder();
            sbQuery.Append("SELECT ");
            sbQuery.Append("M.manproc_id, ");
            sbQuery.Append("PGR.project_group_id, ");
            sbQuery.Append("PGR.title, ");
            sbQuery.Append("PGR.description ");
            // The inner join drops procedures whose project_group_id has no matching group, so
            // such a procedure yields null just like an unknown procedure id.
            sbQuery.Append("FROM (ProjectGroup PGR INNER JOIN ManagerProcedure M ON M.project_group_id = PGR.project_group_id) ");
            sbQuery.Append("WHERE M.manproc_id = @manproc_id");

            var laProjectGroups = new List<ProjectGroup>();
            try
            {
                using (var cmd = connection.CreateCommand())
                {
                    cmd.CommandText = sbQuery.ToString();
                    Common.AddParameter(cmd, "@manproc_id", procedureId);

                    var ds = new Datasets.ProjectGroupDS();
                    IDbDataAdapter da = Common.CreateDataAdapter(connection);
                    da.SelectCommand = cmd;
                    da.TableMappings.Add("Table", "ProjectGroup");
                    da.Fill(ds);
                    if (ds.ProjectGroup.Count > 0)
                    {
                        foreach (Datasets.ProjectGroupDS.ProjectGroupRow row in ds.ProjectGroup)
                        {
                            var dtoItem = new ProjectGroup
                            {
                                Id = row.project_group_id,
                                Title = row.IstitleNull() ? string.Empty : row.title,
                                Description = row.IsdescriptionNull() ? string.Empty : row.description
                            };
                            laProjectGroups.Add(dtoItem);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Ошибка при получении списка всех рабочих групп", ex);
            }

            // If the join returns several rows, only the first is used. No rows gives null.
            if (laProjectGroups.Count > 0)
            {
                return laProjectGroups[0];
            }

            return null;
        }

        /// <summary>
        /// Получает количество процедур в рабочей группе.
        /// </summary>
        /// <param name="projectGroup">Рабочая группа</param>
        /// <returns>Количество процедур в рабочей группе</returns>
        public int CountManagerProcedures(ProjectGroup projectGroup)
        {
            var sbQuery = new StringBuilder();

            // PostgreSQL returns COUNT(*) as bigint, so the ::int cast lets GetInt32 below read
            // it; on the other path the value is read without a cast.
            if (Common.IsNpgsqlConnection(connection))
            {
                sbQuery.Append("SELECT COUNT(*)::int FROM ManagerProcedure ");
            }
            else
            {
                sbQuery.Append("SELECT COUNT(*) FROM ManagerProcedure ");
            }

            sbQuery.Append("WHERE project_group_id = @project_group_id");

            IDataReader dr = null;
            try
            {
                using (var cmd = connection.CreateCommand())
                {
                    cmd.CommandText = sbQuery.ToString();
                    // Only the group's Id goes into the query; the Title appears only in the error
                    // log.
                    Common.AddParameter(cmd, "@project_group_id", projectGroup.Id);
                    using (dr = cmd.ExecuteReader())
                    {
                        var intCount = 0;
                        // No row or a database null yields 0, so a group with no procedures and an
                        // id that does not exist both count as 0.
                        if (dr.Read() && !Common.IsDBNull(dr.GetValue(0)))
                        {
                            intCount = dr.GetInt32(0);
                        }
                        return intCount;
                    }
                }
            }
            catch (Exception ex)
            {
                // The reader is closed here if the failure left it open; on normal exit the using
                // block closes it.
                if (dr != null && !dr.IsClosed)
                {
                    dr.Close();
                }
                m_Log.ErrorFormat("Произошла ошибка при получении количества процедур в рабочей группе: {0},\r\n{1}", projectGroup.Title, ex);
                throw new DAOException("Произошла ошибка при получении количества процедур в рабочей группе", ex);
            }
        }

        /// <summary>
        /// Возвращает список идентификаторов процедур указанных рабочих групп.
        /// </summary>
        /// <param name="projectGroups">Рабочие группы.</param>
        /// <returns> Список проектов, принадлежащих указанным рабочим группам. </returns>
        public IList<Guid> GetManagerProcedureIds(IList<ProjectGroup> projectGroups)
        {
            // A null or empty list returns an empty list with no database call. This also avoids
            // building a WHERE clause with no conditions.
            if (projectGroups == null || projectGroups.Count == 0)
            {
                return new List<Guid>();
            }

            var sbQuery = new StringBuilder();
            sbQuery.Append("SELECT ");
            sbQuery.Append("MP.manproc_id ");
            sbQuery.Append("FROM ManagerProcedure MP ");
            sbQuery.Append("WHERE ");
            // One numbered parameter is added per group, joined with OR. For three groups the
            // clause reads "MP.project_group_id = @project_group_id0 OR MP.project_group_id =
            // @project_group_id1 OR MP.project_group_id = @project_group_id2".
            for (var i = 0; i < projectGroups.Count(); i++)
            {
                sbQuery.AppendFormat("MP.project_group_id = @project_group_id{0}", i);
                // The separator is skipped after the last condition so the SQL does not end with a
                // dangling OR.
                if (i != projectGroups.Count() - 1)
                {
                    sbQuery.Append(" OR ");
                }
            }

            IDataReader dr = null;
            var listProcedures = new List<Guid>();
            try
            {
                using (var cmd = connection.CreateCommand())
                {
                    cmd.CommandText = sbQuery.ToString();
                    for (var i = 0; i < projectGroups.Count(); i++)
                    {
                        // Parameter names use the same index i as the WHERE clause above, so the
                        // two loops must stay in step with the list order.
                        Common.AddParameter(cmd, "@project_group_id" + i, projectGroups[i].Id);
                    }

                    using (dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            // The first column must hold a GUID. Each matching procedure appears
                            // once, even if a group is listed twice, because the conditions are
                            // ORed over one table.
                            listProcedures.Add(dr.GetGuid(0));
                        }
                    }
                }
                return listProcedures;
            }
            catch (Exception ex)
            {
                if (dr != null && !dr.IsClosed)
                {
                    dr.Close();
                }
                m_Log.ErrorFormat("Ошибка при получении списка идентификаторов процедур: {0}", ex);
                throw new DAOException("Ошибка при получении списка идентификаторов процедур", ex);
            }
        }

        /// <summary>
        /// Получить список всех рабочих групп.
        /// </summary>
        /// <returns>Список всех рабочих групп.</returns>
        public IList<ProjectGroup> GetAllProjectGroups()
        {
            var sbQuery = new StringBuilder();
            sbQuery.Append("SELECT ");
            sbQuery.Append("PGR.project_group_id, ");
            sbQuery.Append("PGR.title, ");
            sbQuery.Append("PGR.description ");
            sbQuery.Append("FROM ProjectGroup PGR ");

            // This method opens its own read-committed transaction on the connection instead of
            // taking one from the caller.
            var trans = connection.BeginTransaction(IsolationLevel.ReadCommitted);
            var laProjectGroups = new List<ProjectGroup>();
            try
            {
                using (var cmd = connection.CreateCommand())
                {
                    cmd.CommandText = sbQuery.ToString();
                    var ds = new Datasets.ProjectGroupDS();
                    IDbDataAdapter da = Common.CreateDataAdapter(connection);
                    cmd.Transaction = trans;
                    da.SelectCommand = cmd;
                    da.TableMappings.Add("Table", "ProjectGroup");
                    da.Fill(ds);
                    // The commit comes right after Fill and before mapping, because the rows are
                    // already in the dataset and no further database access follows.
                    trans.Commit();
                    if (ds.ProjectGroup.Count > 0)
                    {
                        foreach (Datasets.ProjectGroupDS.ProjectGroupRow row in ds.ProjectGroup)
                        {
                            var dtoItem = new ProjectGroup
                            {
                                Id = row.project_group_id,
                                Title = row.IstitleNull() ? string.Empty : row.title,
                                Description = row.IsdescriptionNull() ? string.Empty : row.description
                            };
                            laProjectGroups.Add(dtoItem);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // A rollback is attempted on any failure inside the try block before the exception
                // is wrapped.
                if (trans != null)
                {
                    trans.Rollback();
                }
                throw new DAOException("Ошибка при получении списка всех рабочих групп", ex);
            }

            // An empty table yields null, not an empty list, so callers must treat null as "no
            // groups".
            if (laProjectGroups.Count > 0)
            {
                return laProjectGroups;
            }

            return null;
        }

        /// <summary>
        /// Обновить информацию в рабочей группе.
        /// </summary>
        /// <param name="projectGroup">Рабочая группа</param>
        public void UpdateProjectGroup(ProjectGroup projectGroup)
        {
            // Title is required, as on insert. The check runs before the try, so its exception is
            // not wrapped, and a null projectGroup fails here with NullReferenceException.
            if (string.IsNullOrEmpty(projectGroup.Title))
            {
                throw new ArgumentNullException("Не указано наименование рабочей группы");
            }

            var sbQuery = new StringBuilder();
            sbQuery.Append("UPDATE ProjectGroup SET ");
            sbQuery.Append("title = @title, ");
            sbQuery.Append("description = @description ");
            sbQuery.Append("WHERE project_group_id = @id");

            try
            {
                using (var cmd = connection.CreateCommand())
                {
                    cmd.CommandText = sbQuery.ToString();
                    Common.AddParameter(cmd, "@title", projectGroup.Title);
                    // Unlike the insert, the description is passed as is, without substituting an
                    // empty string.
                    Common.AddParameter(cmd, "@description", projectGroup.Description);
                    Common.AddParameter(cmd, "@id", projectGroup.Id);
                    // The affected row count is not checked, so an Id with no matching row
                    // completes without error.
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                m_Log.ErrorFormat("Ошибка при обновлении данных о рабочей группе: {0}", ex);
                throw new DAOException("Ошибка при обновлении данных о рабочей группе", ex);
            }
        }

        /// <summary>
        /// Переносит процедуру в указанную рабочую группу.
        /// </summary>
        /// <param name="procedureId">Идентификатор процедуры</param>
        /// <param name="projectGroup">Рабочая группа</param>
        public void MoveManagerProcedure(Guid procedureId, ProjectGroup projectGroup)
        {
            // Ids below 1 are rejected together with a null group, so only positive ids reach the
            // UPDATE.
            if (projectGroup == null || projectGroup.Id < 1)
            {
                throw new ArgumentNullException("Не указан идентификатор рабочей группы");
            }

            var sbQuery = new StringBuilder();
            sbQuery.Append("UPDATE ManagerProcedure SET ");
            sbQuery.Append("project_group_id = @project_group_id ");
            sbQuery.Append("WHERE manproc_id = @manproc_id");

            try
            {
                using (var cmd = connection.CreateCommand())
                {
                    cmd.CommandText = sbQuery.ToString();
                    Common.AddParameter(cmd, "@project_group_id", projectGroup.Id);
                    Common.AddParameter(cmd, "@manproc_id", procedureId);
                    // Only the procedure's group reference changes. An unknown procedureId updates
                    // zero rows without error.
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                // Only the exception message is logged here; the full exception travels as
                // InnerException of the DAOException.
                m_Log.ErrorFormat("Ошибка при обновлении данных о рабочей группе: {0}", ex.Message);
                throw new DAOException("Ошибка при обновлении данных о рабочей группе", ex);
            }
        }

        /// <summary>
        /// Deletes the specified project group.
        /// </summary>
        /// <param name="id">Идентификатор удаленной записи.</param>
        /// <param name="trans">Транзакция.</param>
        public void DeleteProjectGroup(int id, IDbTransaction trans)
        {
            // The DELETE touches only ProjectGroup; ManagerProcedure rows that reference the group
            // are not changed by this method.
            var strSQL = "DELETE FROM ProjectGroup WHERE project_group_id = @project_group_id";

            try
            {
                using (var cmd = connection.CreateCommand())
                {

                    cmd.CommandText = strSQL;
                    // The command runs inside the caller's transaction, so the delete becomes
                    // permanent only when the caller commits.
                    cmd.Transaction = trans;
                    Common.AddParameter(cmd, "@project_group_id", id);
                    // A missing id deletes nothing and raises no error.
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                // Failures are wrapped but not logged here, unlike in insert and update.
                throw new DAOException("Произошла ошибка при удалении рабочей группы", ex);
            }
        }
    }
}
