/*
 * Stores and reads project groups through the connection held by DbAccessBase, building each SQL
 * statement from StringTable fragments and binding values with DatabaseHelpers.AddParameter.
 * Lookups fill an instance of Dialogs.e through an IDbDataAdapter and turn each row into a
 * ProjectGroup, while counts and GUID lists are read with an IDataReader. Insert and delete run in
 * a transaction the caller supplies, and GetAllProjectGroups opens and commits its own. A database
 * failure inside a method's try block is rethrown as DataMappingException with the original
 * exception inside, so callers need to catch only that one type; several methods also log the
 * failure first.
 */
using GARTARO.Domain;
using App.DocumentScanning;
using App.Resources;
using Dialogs;
using log4net;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

namespace App.Membership.Dao
{
    /// <summary>
    /// Uses the connection field inherited from DbAccessBase, whose constructor may swap a null
    /// connection for DbConnectionManager's connection.
    /// </summary>
    internal class ProjectGroupRepository : DbAccessBase
    {
        private static readonly ILog Log = LogManager.GetLogger(typeof(ProjectGroupRepository));

        public ProjectGroupRepository(IDbConnection connection) : base(connection)
        {
        }

        /// <summary>
        /// Inserts a group and returns it with the id the database assigned. A null or empty title
        /// is rejected before any SQL runs, and that ArgumentNullException is not wrapped because
        /// it is thrown outside the try block. A null description is stored as an empty string, but
        /// the returned object keeps the value the caller passed.
        /// </summary>
        public ProjectGroup InsertProjectGroup(string title, string description, IDbTransaction transaction)
        {
            if (string.IsNullOrEmpty(title))
            {
                throw new ArgumentNullException(StringTable.EAN());
            }
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append(StringTable.EAn());
            stringBuilder.Append(StringTable.EAO());
            stringBuilder.Append(StringTable.cFF());
            stringBuilder.Append(StringTable.EAo());
            try
            {
                using (IDbCommand dbCommand = this.connection.CreateCommand())
                {
                    // The command joins the caller's transaction; this method neither commits nor
                    // rolls back.
                    dbCommand.Transaction = transaction;
                    dbCommand.CommandText = stringBuilder.ToString();
                    DatabaseHelpers.AddParameter(dbCommand, StringTable.CmI(), title);
                    DatabaseHelpers.AddParameter(dbCommand, StringTable.aCA(), string.IsNullOrEmpty(description) ? string.Empty : description);
                    dbCommand.ExecuteNonQuery();
                    // After the insert, the same command is reused with a database-specific query,
                    // and its parameters are still attached. The scalar result is cast straight to
                    // int, so that query must return an int for the provider in use.
                    if (DatabaseHelpers.IsPostgres(this.connection))
                    {
                        dbCommand.CommandText = StringTable.EAP();
                    }
                    else
                    {
                        dbCommand.CommandText = StringTable.EAp();
                    }
                    int id = (int)dbCommand.ExecuteScalar();
                    return new ProjectGroup
                    {
                        Id = id,
                        Title = title,
                        Description = description
                    };
                }
            }
            catch (Exception ex)
            {
                // Title and description are logged before wrapping, so the log shows which insert
                // failed.
                Log.ErrorFormat(StringTable.EAQ(), title, description, ex);
                throw new DataMappingException(StringTable.EAq(), ex);
            }
        }

        /// <summary>
        /// Returns the group with the given id, or null when no row matches.
        /// </summary>
        public ProjectGroup FindProjectGroupById(int id)
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append(StringTable.acP());
            stringBuilder.Append(StringTable.EAR());
            stringBuilder.Append(StringTable.EAr());
            stringBuilder.Append(StringTable.EAS());
            stringBuilder.Append(StringTable.EAs());
            stringBuilder.Append(StringTable.EAT());
            IDataReader dataReader = null;
            IList<ProjectGroup> list = new List<ProjectGroup>();
            try
            {
                using (IDbCommand dbCommand = this.connection.CreateCommand())
                {
                    global::Dialogs.e dataSet = new global::Dialogs.e();
                    IDbDataAdapter dbDataAdapter = DatabaseHelpers.CreateAdapter(this.connection);
                    dbCommand.CommandText = stringBuilder.ToString();
                    DatabaseHelpers.AddParameter(dbCommand, StringTable.EAt(), id);
                    dbDataAdapter.SelectCommand = dbCommand;
                    dbDataAdapter.TableMappings.Add(StringTable.ui(), StringTable.Cku());
                    dbDataAdapter.Fill(dataSet);
                    // Rows are mapped only when dataSet.A.b is positive, and each row's A is
                    // compared with id again, so rows with any other value are skipped. Title and
                    // Description become empty strings when row.c() or row.d() returns true.
                    if (dataSet.A.b > 0)
                    {
                        foreach (global::Dialogs.e.gdj row in dataSet.A)
                        {
                            if (row.A == id)
                            {
                                ProjectGroup projectGroup = new ProjectGroup
                                {
                                    Id = row.A,
                                    Title = (row.c() ? string.Empty : row.a),
                                    Description = (row.d() ? string.Empty : row.B)
                                };
                                list.Add(projectGroup);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                if (dataReader != null && !dataReader.IsClosed)
                {
                    dataReader.Close();
                }
                throw new DataMappingException(StringTable.EAU(), ex);
            }
            // If several rows match, only the first mapped one is returned.
            if (list.Count > 0)
            {
                return list[0];
            }
            return null;
        }

        /// <summary>
        /// Unlike FindProjectGroupById, this keeps every returned row without comparing ids, and
        /// returns the first one or null.
        /// </summary>
        public ProjectGroup FindProjectGroupByGuid(Guid guid)
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append(StringTable.acP());
            stringBuilder.Append(StringTable.EAu());
            stringBuilder.Append(StringTable.EAV());
            stringBuilder.Append(StringTable.EAv());
            stringBuilder.Append(StringTable.EAW());
            stringBuilder.Append(StringTable.EAw());
            stringBuilder.Append(StringTable.EAX());
            IList<ProjectGroup> list = new List<ProjectGroup>();
            try
            {
                using (IDbCommand dbCommand = this.connection.CreateCommand())
                {
                    dbCommand.CommandText = stringBuilder.ToString();
                    DatabaseHelpers.AddParameter(dbCommand, StringTable.LocalText649(), guid);
                    global::Dialogs.e dataSet = new global::Dialogs.e();
                    IDbDataAdapter dbDataAdapter = DatabaseHelpers.CreateAdapter(this.connection);
                    dbDataAdapter.SelectCommand = dbCommand;
                    dbDataAdapter.TableMappings.Add(StringTable.ui(), StringTable.Cku());
                    dbDataAdapter.Fill(dataSet);
                    if (dataSet.A.b > 0)
                    {
                        foreach (global::Dialogs.e.gdj row in dataSet.A)
                        {
                            ProjectGroup projectGroup = new ProjectGroup
                            {
                                Id = row.A,
                                Title = (row.c() ? string.Empty : row.a),
                                Description = (row.d() ? string.Empty : row.B)
                            };
                            list.Add(projectGroup);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                throw new DataMappingException(StringTable.EAx(), ex);
            }
            if (list.Count > 0)
            {
                return list[0];
            }
            return null;
        }

        /// <summary>
        /// Returns the first column of the first row as the count. No row, or a value that
        /// DatabaseHelpers.IsNull reports as null, gives 0.
        /// </summary>
        public int CountUsersInGroup(ProjectGroup projectGroup)
        {
            StringBuilder stringBuilder = new StringBuilder();
            // Only the start of the query differs between Postgres and other databases; the EAZ
            // fragment is appended in both cases.
            if (DatabaseHelpers.IsPostgres(this.connection))
            {
                stringBuilder.Append(StringTable.EAY());
            }
            else
            {
                stringBuilder.Append(StringTable.EAy());
            }
            stringBuilder.Append(StringTable.EAZ());
            IDataReader dataReader = null;
            try
            {
                using (IDbCommand dbCommand = this.connection.CreateCommand())
                {
                    dbCommand.CommandText = stringBuilder.ToString();
                    DatabaseHelpers.AddParameter(dbCommand, StringTable.cue(), projectGroup.Id);
                    int result;
                    using (dataReader = dbCommand.ExecuteReader())
                    {
                        int num = 0;
                        if (dataReader.Read() && !DatabaseHelpers.IsNull(dataReader.GetValue(0)))
                        {
                            num = dataReader.GetInt32(0);
                        }
                        result = num;
                    }
                    return result;
                }
            }
            catch (Exception ex)
            {
                if (dataReader != null && !dataReader.IsClosed)
                {
                    dataReader.Close();
                }
                // projectGroup must not be null: its Id is bound to the query and its Title is
                // logged on failure.
                Log.ErrorFormat(StringTable.EAz(), projectGroup.Title, ex);
                throw new DataMappingException(StringTable.CLc(), ex);
            }
        }

        /// <summary>
        /// Returns the GUIDs stored for the given groups, in the order the reader yields them. A
        /// null or empty list returns a new empty list without touching the database.
        /// </summary>
        public IList<Guid> GetGroupGuids(IList<ProjectGroup> projectGroups)
        {
            if (projectGroups == null || projectGroups.Count == 0)
            {
                return new List<Guid>();
            }
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append(StringTable.acP());
            stringBuilder.Append(StringTable.EaA());
            stringBuilder.Append(StringTable.CRz());
            stringBuilder.Append(StringTable.Clk());
            // Each id is formatted into the Eaa fragment, and the aDi separator goes between
            // entries but not after the last one. For ids 3 and 7 the text gets Eaa with 3, then
            // aDi, then Eaa with 7. The ids are written into the SQL text as integers rather than
            // bound as parameters.
            for (int i = 0; i < projectGroups.Count(); i++)
            {
                stringBuilder.AppendFormat(StringTable.Eaa(), projectGroups[i].Id);
                if (i != projectGroups.Count() - 1)
                {
                    stringBuilder.Append(StringTable.aDi());
                }
            }
            IDataReader dataReader = null;
            List<Guid> list = new List<Guid>();
            try
            {
                using (IDbCommand dbCommand = this.connection.CreateCommand())
                {
                    dbCommand.CommandText = stringBuilder.ToString();
                    using (dataReader = dbCommand.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            // GetGuid(0) requires the first column to be readable as a GUID.
                            list.Add(dataReader.GetGuid(0));
                        }
                    }
                }
                return list;
            }
            catch (Exception ex)
            {
                if (dataReader != null && !dataReader.IsClosed)
                {
                    dataReader.Close();
                }
                Log.ErrorFormat(StringTable.EaB(), ex);
                throw new DataMappingException(StringTable.Eab(), ex);
            }
        }

        /// <summary>
        /// Reads every group inside a ReadCommitted transaction opened on the connection itself, so
        /// the connection must already be open. BeginTransaction sits outside the try block, so a
        /// failure there is not wrapped. When there are no rows the method returns null, not an
        /// empty list, so callers must check for null.
        /// </summary>
        public IList<ProjectGroup> GetAllProjectGroups()
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append(StringTable.acP());
            stringBuilder.Append(StringTable.EAV());
            stringBuilder.Append(StringTable.EAv());
            stringBuilder.Append(StringTable.EAW());
            stringBuilder.Append(StringTable.EaC());
            IDbTransaction dbTransaction = this.connection.BeginTransaction(IsolationLevel.ReadCommitted);
            IList<ProjectGroup> list = new List<ProjectGroup>();
            try
            {
                using (IDbCommand dbCommand = this.connection.CreateCommand())
                {
                    dbCommand.CommandText = stringBuilder.ToString();
                    global::Dialogs.e dataSet = new global::Dialogs.e();
                    IDbDataAdapter dbDataAdapter = DatabaseHelpers.CreateAdapter(this.connection);
                    dbCommand.Transaction = dbTransaction;
                    dbDataAdapter.SelectCommand = dbCommand;
                    dbDataAdapter.TableMappings.Add(StringTable.ui(), StringTable.Cku());
                    dbDataAdapter.Fill(dataSet);
                    // The commit follows Fill directly; the rows are mapped afterwards from the
                    // filled data set.
                    dbTransaction.Commit();
                    if (dataSet.A.b > 0)
                    {
                        foreach (global::Dialogs.e.gdj row in dataSet.A)
                        {
                            ProjectGroup projectGroup = new ProjectGroup
                            {
                                Id = row.A,
                                Title = (row.c() ? string.Empty : row.a),
                                Description = (row.d() ? string.Empty : row.B)
                            };
                            list.Add(projectGroup);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                if (dbTransaction != null)
                {
                    dbTransaction.Rollback();
                }
                throw new DataMappingException(StringTable.EAx(), ex);
            }
            if (list.Count > 0)
            {
                return list;
            }
            return null;
        }

        /// <summary>
        /// Overwrites the title and description of the row with projectGroup.Id. The empty-title
        /// check runs before the try block, so it surfaces as ArgumentNullException rather than
        /// DataMappingException. Unlike insert, a null Description is bound as it is. No
        /// transaction is set on the command.
        /// </summary>
        public void UpdateProjectGroup(ProjectGroup projectGroup)
        {
            if (string.IsNullOrEmpty(projectGroup.Title))
            {
                throw new ArgumentNullException(StringTable.EAN());
            }
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append(StringTable.Eac());
            stringBuilder.Append(StringTable.EaD());
            stringBuilder.Append(StringTable.Ead());
            stringBuilder.Append(StringTable.EaE());
            try
            {
                using (IDbCommand dbCommand = this.connection.CreateCommand())
                {
                    dbCommand.CommandText = stringBuilder.ToString();
                    DatabaseHelpers.AddParameter(dbCommand, StringTable.CmI(), projectGroup.Title);
                    DatabaseHelpers.AddParameter(dbCommand, StringTable.aCA(), projectGroup.Description);
                    DatabaseHelpers.AddParameter(dbCommand, StringTable.LocalText644(), projectGroup.Id);
                    dbCommand.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                Log.ErrorFormat(StringTable.CLE(), ex);
                throw new DataMappingException(StringTable.CLe(), ex);
            }
        }

        /// <summary>
        /// Stores guid against an existing group; a null group or an Id below 1 is rejected before
        /// any SQL runs. Only the exception message is logged here, whereas UpdateProjectGroup logs
        /// the whole exception object.
        /// </summary>
        public void AssignGroupGuid(Guid guid, ProjectGroup projectGroup)
        {
            if (projectGroup == null || projectGroup.Id < 1)
            {
                throw new ArgumentNullException(StringTable.Eae());
            }
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append(StringTable.aMs());
            stringBuilder.Append(StringTable.EaF());
            stringBuilder.Append(StringTable.amN());
            try
            {
                using (IDbCommand dbCommand = this.connection.CreateCommand())
                {
                    dbCommand.CommandText = stringBuilder.ToString();
                    DatabaseHelpers.AddParameter(dbCommand, StringTable.cue(), projectGroup.Id);
                    DatabaseHelpers.AddParameter(dbCommand, StringTable.LocalText649(), guid);
                    dbCommand.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                Log.ErrorFormat(StringTable.CLE(), ex.Message);
                throw new DataMappingException(StringTable.CLe(), ex);
            }
        }

        /// <summary>
        /// Deletes by id within the caller's transaction. The SQL is a single StringTable entry,
        /// and failures are wrapped without logging.
        /// </summary>
        public void DeleteProjectGroup(int id, IDbTransaction transaction)
        {
            string text = StringTable.Eaf();
            try
            {
                using (IDbCommand dbCommand = this.connection.CreateCommand())
                {
                    dbCommand.CommandText = text;
                    dbCommand.Transaction = transaction;
                    DatabaseHelpers.AddParameter(dbCommand, StringTable.cue(), id);
                    dbCommand.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DataMappingException(StringTable.CJY(), ex);
            }
        }
    }
}
