/*
 * Generic data access driven by delegate lists. Subclasses register readers that fill an object
 * from a data row, and command builders for insert, update and delete. They also supply the SELECT
 * text, the fixed parameters and the error messages. GetWhere builds the query, binds parameters,
 * runs a reader and turns every row into a new T with the readers. Create, Update and Delete run
 * each builder's command inside one transaction. Failures leave as DAOException.
 */
using System;
using System.Collections.Generic;
using System.Data;

namespace GARTARO.Data.CS.DebtorWorkers.DAO
{
    public abstract class BaseDAO<T>: IBaseDAO<T> where T: new()
    {
        /// <summary>
        /// One connection is shared by every query and command. The calls here neither open nor
        /// close it, so the caller must have it open.
        /// </summary>
        protected IDbConnection _conn;

        public BaseDAO(IDbConnection dbConnection)
        {
            this._conn = dbConnection;
        }

        public abstract T GetById(Guid Id);

        /// <summary>
        /// Each row or command runs the delegates in registration order, so a subclass's delegates
        /// run after its base class's.
        /// </summary>
        protected List<Action<T, IDataReader>> ReadMethods = new List<Action<T, IDataReader>>();
        protected List<Action<T, IDbCommand>> InsertMethods = new List<Action<T, IDbCommand>>();
        protected List<Action<T, IDbCommand>> UpdateMethods = new List<Action<T, IDbCommand>>();
        protected List<Action<Guid, IDbCommand>> DeleteMethods = new List<Action<Guid, IDbCommand>>();

        /// <summary>
        /// The list is filled before it is returned, and this is required: GetWhere disposes the
        /// reader as soon as this method returns, so a lazily read sequence would find it closed.
        /// </summary>
        protected IEnumerable<T> ReadAs(IDataReader reader)
        {
            var companies = new List<T>();

        while (reader.Read())
        {
            var comapny = new T();

            ReadMethods.ForEach(t=>t(comapny, reader));
            companies.Add(comapny);
        }

            return companies;
        }

        public T Create(T obj, IDbTransaction tr = null)
        {
            GenerateCommand(tr, obj, InsertMethods, createError);

            return obj;
        }

        public T Update(T obj, IDbTransaction tr = null)
        {
            GenerateCommand(tr, obj, UpdateMethods, updateError);

            return obj;
        }

        public void Delete(Guid id, IDbTransaction tr = null)
        {
            GenerateCommand(tr, id, DeleteMethods, deleteError);
        }

        /// <summary>
        /// When no transaction is passed, one is begun on the connection, committed after all
        /// commands and rolled back on any error; a passed transaction is left to the caller. Each registered method fills
        /// one command, and each command is executed once. With an empty method list, only the
        /// commit of a transaction begun here happens.
        /// </summary>
        protected void GenerateCommand(IDbTransaction tr, T obj, List<Action<T, IDbCommand>> methods, string exMessage)
        {
            // This is captured before tr is replaced below, because afterwards tr is never null
            // and ownership could no longer be told apart.
            var ownsTr = tr == null;
            try
            {
                if (ownsTr)
                {
                    tr = _conn.BeginTransaction();
                }

                methods.ForEach(t =>
                {
                    using (var cmd = _conn.CreateCommand())
                    {
                        cmd.Transaction = tr;
                        t(obj, cmd);
                        cmd.ExecuteNonQuery();
                    }
                });

                if (ownsTr) tr.Commit();
            }
            catch(Exception ex)
            {
                // tr is null here only if BeginTransaction itself threw, and then there is nothing
                // to roll back.
                if (ownsTr) tr?.Rollback();

                // Every failure, including one from a builder delegate, is wrapped with the
                // subclass's message for the operation.
                throw new DAOException(exMessage, ex);
            }
        }

        /// <summary>
        /// This overload does the same transaction handling for delete builders, which receive only
        /// the id.
        /// </summary>
        protected void GenerateCommand(IDbTransaction tr, Guid id, List<Action<Guid, IDbCommand>> methods, string exMessage)
        {
            var ownsTr = tr == null;
            try
            {
                if (ownsTr)
                {
                    tr = _conn.BeginTransaction();
                }

                methods.ForEach(t =>
                {
                    using (var cmd = _conn.CreateCommand())
                    {
                        cmd.Transaction = tr;
                        t(id, cmd);
                        cmd.ExecuteNonQuery();
                    }
                });

                if (ownsTr) tr.Commit();
            }
            catch (Exception ex)
            {
                if (ownsTr) tr?.Rollback();

                throw new DAOException(exMessage, ex);
            }
        }

        /// <summary>
        /// These messages become the DAOException text for Create, Delete and Update.
        /// </summary>
        protected abstract string createError { get; set; }
        protected abstract string deleteError { get; set; }
        protected abstract string updateError { get; set; }

        /// <summary>
        /// This is the FROM-clause text that a subclass's whereExpr puts after FROM.
        /// </summary>
        protected abstract string joinExpr { get; set; }

        public IEnumerable<T> GetAll()
        {
            // A null condition asks whereExpr for a query with no caller filter and no limit.
            return GetWhere(null);
        }

        //Фильтр данных по условию где конструируемый sql запрос, передаваемые параматры sql запроса, ограничение записей
        public IEnumerable<T> GetWhere(string sqlCondition, Dictionary<string, object> parameters = null, int? limit = null)
        {
            // The condition is inserted into the SQL as text, so values must reach it through
            // @-named entries in parameters and not by concatenation.
            var sqlExpr = whereExpr(sqlCondition, limit);
            IDataReader reader = null;

            try
            {
                using (var command = _conn.CreateCommand())
                {
                    command.CommandText = sqlExpr;

                    // The fixed subclass parameters go first, then the caller's. The SQL from
                    // whereExpr may reference either set.
                    AddParams(command, extraParams);
                    AddParams(command, parameters);

                    using (reader = command.ExecuteReader())
                    {
                        return ReadAs(reader);
                    }
                }
            }
            catch (Exception ex)
            {
                // The using blocks have already disposed the reader once the exception reaches
                // here, so this close only matters if it is still open.
                if (reader != null && !reader.IsClosed)
                {
                    reader.Close();
                }

                throw new DAOException("Произошла ошибка при получени списка контрагентов", ex);
            }
        }

        /// <summary>
        /// Bool, string and Guid values get an explicit type; null becomes DBNull and every other
        /// type is left for the provider to infer.
        /// </summary>
        protected void AddParams(IDbCommand cmd, Dictionary<string, object> parameters)
        {
            // A null dictionary adds nothing, so callers may pass none.
            if (parameters == null)
            {
                return;
            }

            foreach (var param in parameters)
            {
                if (param.Value is bool)
                {
                    cmd.Parameters.Add(CreateParameter(cmd, param.Key, DbType.Boolean, param.Value));
                }
                else if (param.Value is string)
                {
                    cmd.Parameters.Add(CreateParameter(cmd, param.Key, DbType.String, param.Value));
                }
                else if (param.Value is Guid)
                {
                    cmd.Parameters.Add(CreateParameter(cmd, param.Key, DbType.Guid, param.Value));
                }
                else
                {
                    var parameter = cmd.CreateParameter();
                    parameter.ParameterName = param.Key;
                    parameter.Value = param.Value ?? DBNull.Value;
                    cmd.Parameters.Add(parameter);
                }
            }
        }

        /// <summary>
        /// These parameters are bound to every GetWhere query, ahead of the caller's.
        /// </summary>
        protected abstract Dictionary<string, object> extraParams { get; set; }

        /// <summary>
        /// Returns the complete SELECT for a condition, which may be null, and an optional row
        /// limit.
        /// </summary>
        protected abstract string whereExpr(string sqlCondition, int? limit);

        #region Utils

        /// <summary>
        /// The parameter is created on the command but not added to it. The caller must add it to
        /// cmd.Parameters.
        /// </summary>
        public static IDbDataParameter CreateParameter(IDbCommand command, string name, DbType dbType, object value)
        {
            var parameter = command.CreateParameter();
            parameter.ParameterName = name;
            parameter.DbType = dbType;
            parameter.Value = value;

            return parameter;
        }

        /// <summary>
        /// DBNull becomes null. Any exception from the indexer, such as a column name the reader
        /// lacks, also gives null, so a caller cannot tell a missing column from a NULL value.
        /// </summary>
        public object GetByColumn(string column, IDataReader reader)
        {
            try
            {
                object ob = reader[column];
                if (ob is DBNull)
                {
                    ob = null;
                }

                return ob;
            }
            catch
            {

            }

            return null;
        }

        public static string NullToEmpty(string val)
        {
            return val ?? String.Empty;
        }

        /// <summary>
        /// Turns a nullable int into a parameter value: 5 stays a boxed 5, and null becomes
        /// DBNull.Value, which providers accept as SQL NULL.
        /// </summary>
        public static object IntOrNull(int? intVal)
        {
            return intVal ?? (object)DBNull.Value;
        }

        #endregion
    }
}
