/*
 * Loads arbitration managers and procedure types from a database into in-memory lists. The
 * abstract base holds the connection string and the query and mapping logic, while the two sealed
 * subclasses differ only in which configured connection string they default to and which
 * connection they create. Each query opens its own connection, reads every row into a new list and
 * disposes the connection, command and reader before returning. Any failure is rethrown as an
 * ApplicationException that carries the original error as its inner exception.
 */
#region Using directives

using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using GARTARO.DBHelpers;
using GARTARO.MonitoringProcedures.Main.DataModels;

#endregion

namespace GARTARO.MonitoringProcedures.Main.DAO
{
    /// <summary>
    /// Internal contract for the two read operations; the base class implements it.
    /// </summary>
    internal interface IMonitoringProceduresDAO
    {
        IEnumerable<DataManagerInfo> GetManagers();

        IEnumerable<DataProcedureTypeInfo> GetProcedureTypes();
    }

    public abstract class BaseMonitoringProceduresDAO : IMonitoringProceduresDAO
    {
        /// <summary>
        /// Set by the constructors and passed to GetConnection on every query; nothing here checks
        /// it for null or empty.
        /// </summary>
        protected string _connStr;

        /// <summary>
        /// Backend-specific factory; the base class opens the returned connection itself and
        /// disposes it when the query finishes.
        /// </summary>
        protected abstract IDbConnection GetConnection(string connStr);

        public BaseMonitoringProceduresDAO()
        {
            _connStr = DbConnectionUtils.GetConnectionStringByConfig();
        }

        public BaseMonitoringProceduresDAO(string connStr)
        {
            _connStr = connStr;
        }

        /// <summary>
        /// Produces one DataManagerInfo per row. Columns are matched by name rather than position,
        /// so their order in the SELECT does not matter and any column not listed in the switch is
        /// ignored.
        /// </summary>
        public IEnumerable<DataManagerInfo> GetManagers()
        {
            var sqlText = "SELECT manager_id, lastname, firstname, middlename FROM Manager";
            var result = new List<DataManagerInfo>();
            try
            {
                using (var conn = GetConnection(_connStr))
                {
                    conn.Open();
                    var cmd = conn.CreateCommand();
                    cmd.CommandText = sqlText;
                    // The command is created before this block, and the using still disposes it
                    // once reading ends.
                    using (cmd)
                    {
                        using (var reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                var row = new DataManagerInfo();
                                // Names are preset so that a NULL column, which is skipped below,
                                // yields an empty string instead of the model's default value.
                                row.Lastname = string.Empty;
                                row.Firstname = string.Empty;
                                row.Middlename = string.Empty;
                                for (var i = 0; i < reader.FieldCount; i++)
                                {
                                    // Skipping NULLs avoids the exception that GetGuid or
                                    // GetString would raise on a DBNull value.
                                    if (reader.IsDBNull(i))
                                    {
                                        continue;
                                    }
                                    
                                    switch (reader.GetName(i))
                                    {
                                        case ("manager_id"):
                                            row.ManagerId = reader.GetGuid(i);
                                            break;
                                        case ("lastname"):
                                            row.Lastname = reader.GetString(i);
                                            break;
                                        case ("firstname"):
                                            row.Firstname = reader.GetString(i);
                                            break;
                                        case ("middlename"):
                                            row.Middlename = reader.GetString(i);
                                            break;
                                    }
                                }

                                result.Add(row);
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // Wrapping covers failures in opening, executing and reading alike, so a partly
                // filled list is never returned.
                throw new ApplicationException("Мониторинг процедур: Произошла ошибка при получении списка арбитражных управляющих.", e);
            }

            return result;
        }

        public IEnumerable<DataProcedureTypeInfo> GetProcedureTypes()
        {
            // Keeps only procedures flagged as custom or those that have a parent. A row where
            // custom is false and parent_id is NULL is excluded.
            var sqlText = "SELECT procedure_id, shortname FROM ProcedureList WHERE custom = TRUE OR parent_id IS NOT NULL";
            var result = new List<DataProcedureTypeInfo>();
            try
            {
                using (var conn = GetConnection(_connStr))
                {
                    conn.Open();
                    var cmd = conn.CreateCommand();
                    cmd.CommandText = sqlText;
                    using (cmd)
                    {
                        using (var reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                // Unlike managers, no field is preset, so a NULL shortname leaves
                                // Name at the model's default value.
                                var row = new DataProcedureTypeInfo();
                                for (var i = 0; i < reader.FieldCount; i++)
                                {
                                    if (reader.IsDBNull(i))
                                    {
                                        continue;
                                    }
                                    
                                    switch (reader.GetName(i))
                                    {
                                        case ("procedure_id"):
                                            row.ProcedureTypeId = reader.GetGuid(i);
                                            break;
                                        case ("shortname"):
                                            row.Name = reader.GetString(i);
                                            break;
                                    }
                                }

                                result.Add(row);
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                throw new ApplicationException("Мониторинг процедур: Произошла ошибка при получении списка типов процедур.", e);
            }

            return result;
        }
    }

    /// <summary>
    /// Драйвер доступа к мониторингу процедур из Access.
    /// </summary>
    sealed public class MAMonitoringProceduresDAO : BaseMonitoringProceduresDAO, IMonitoringProceduresDAO
    {
        /// <summary>
        /// The base parameterless constructor runs first and reads the general configured string.
        /// That value is then replaced with the Access-specific one.
        /// </summary>
        public MAMonitoringProceduresDAO()
        {
            _connStr = DbConnectionUtils.GetMAConnectionStringByConfig();
        }

        public MAMonitoringProceduresDAO(string connStr) : base(connStr)
        {
        }

        /// <summary>
        /// The Access connection is created from whichever string the constructor stored.
        /// </summary>
        protected override IDbConnection GetConnection(string connStr)
        {
            return DbConnectionUtils.GetMAConnection(connStr);
        }
    }

    /// <summary>
    /// Драйвер доступа к мониторингу процедур из PostgreSQL.
    /// </summary>
    sealed public class PGMonitoringProceduresDAO : BaseMonitoringProceduresDAO, IMonitoringProceduresDAO
    {
        /// <summary>
        /// As with the Access class, the base constructor's general string is overwritten here,
        /// this time with the PostgreSQL-specific one.
        /// </summary>
        public PGMonitoringProceduresDAO()
        {
            _connStr = DbConnectionUtils.GetPGConnectionStringByConfig();
        }

        public PGMonitoringProceduresDAO(string connStr) : base(connStr)
        {
        }

        /// <summary>
        /// The PostgreSQL connection is created from whichever string the constructor stored.
        /// </summary>
        protected override IDbConnection GetConnection(string connStr)
        {
            return DbConnectionUtils.GetPGConnection(connStr);
        }
    }
}
