/*
 * Runs generic ADO.NET reads and writes, with subclasses supplying the table name, SQL texts,
 * fixed query parameters and the query builder. A read builds the query, binds the fixed
 * parameters and then the per-call ones, and passes each row through every registered row mapper
 * into a new entity. A write runs a list of actions, each filling its own command, all in one
 * transaction. Failures are wrapped in DataMappingException. The connection is never opened or
 * closed here, so callers must hand it over ready for use.
 */
using App.DocumentScanning;
using App.Resources;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;

namespace App.Data5
{
    public abstract class RepositoryBase<T0> : IDataWriter<T0>
        where T0 : new()
    {
        /// <summary>
        /// Shared by every command and transaction this repository creates.
        /// </summary>
        protected IDbConnection connection;

        /// <summary>
        /// Run in registration order on each row, so a later mapper overwrites any field an earlier
        /// one set.
        /// </summary>
        protected List<Action<T0, IDataReader>> rowMappers;

        /// <summary>
        /// Each action fills one command, which runs at once. An empty list executes nothing, but
        /// an owned transaction is still committed.
        /// </summary>
        protected List<Action<T0, IDbCommand>> insertActions;

        protected List<Action<T0, IDbCommand>> updateActions;

        /// <summary>
        /// Delete actions receive only the key, not an entity.
        /// </summary>
        protected List<Action<Guid, IDbCommand>> deleteActions;

        /// <summary>
        /// These three texts are passed to the executors only as the label for a wrapped exception.
        /// The actions themselves set each command's text.
        /// </summary>
        protected abstract string InsertSql { get; set; }

        protected abstract string DeleteSql { get; set; }

        protected abstract string UpdateSql { get; set; }

        public abstract T0 GetWriteTarget(Guid id);

        protected abstract string TableName { get; set; }

        protected abstract Dictionary<string, object> QueryParameters { get; set; }

        /// <summary>
        /// A null filter means all rows, and a null limit means no row cap.
        /// </summary>
        protected abstract string BuildQuery(string where, int? top);

        /// <summary>
        /// The lists are created before subclass constructors run, so subclasses can add to them.
        /// </summary>
        public RepositoryBase(IDbConnection db)
        {
            rowMappers = new List<Action<T0, IDataReader>>();
            insertActions = new List<Action<T0, IDbCommand>>();
            updateActions = new List<Action<T0, IDbCommand>>();
            deleteActions = new List<Action<Guid, IDbCommand>>();
            connection = db;
        }

        /// <summary>
        /// Reads the reader to its end and materializes every row. The reader is left open for the
        /// caller to dispose.
        /// </summary>
        protected IEnumerable<T0> ReadEntities(IDataReader reader)
        {
            var records = new List<T0>();
            while (reader.Read())
            {
                var model = new T0();
                rowMappers.ForEach(delegate(Action<T0, IDataReader> mapper)
                {
                    mapper(model, reader);
                });
                records.Add(model);
            }
            return records;
        }

        /// <summary>
        /// Returns the same instance it was given. Any changes the actions make to it are visible
        /// to the caller.
        /// </summary>
        public T0 WriteItem(T0 rec, IDbTransaction transaction = null)
        {
            ExecuteInTransaction(transaction, rec, insertActions, InsertSql);
            return rec;
        }

        public T0 UpdateItem(T0 rec, IDbTransaction transaction = null)
        {
            ExecuteInTransaction(transaction, rec, updateActions, UpdateSql);
            return rec;
        }

        /// <summary>
        /// This Guid overload is the delete path: it runs the delete actions for the key.
        /// </summary>
        public void WriteItem(Guid id, IDbTransaction transaction = null)
        {
            ExecuteKeyInTransaction(transaction, id, deleteActions, DeleteSql);
        }

        /// <summary>
        /// The actions run in list order, each on a fresh command bound to the shared transaction.
        /// A throw stops the remaining actions.
        /// </summary>
        protected void ExecuteInTransaction(IDbTransaction transaction, T0 rec, List<Action<T0, IDbCommand>> actions, string methodName)
        {
            var ownsTransaction = transaction == null;
            try
            {
                // Without a caller transaction one is opened here, and it is then committed or
                // rolled back here too. A transaction passed in is left to the caller to commit or
                // roll back, so callers can group several calls in one.
                if (transaction == null)
                {
                    transaction = connection.BeginTransaction();
                }
                actions.ForEach(delegate(Action<T0, IDbCommand> action)
                {
                    using (var dbCommand = connection.CreateCommand())
                    {
                        dbCommand.Transaction = transaction;
                        action(rec, dbCommand);
                        dbCommand.ExecuteNonQuery();
                    }
                });
                if (ownsTransaction)
                {
                    transaction.Commit();
                }
            }
            catch (Exception innerEx)
            {
                // The null check covers a failure inside BeginTransaction itself, when no
                // transaction exists to roll back.
                if (ownsTransaction && transaction != null)
                {
                    transaction.Rollback();
                }
                // A caller-supplied transaction is not rolled back here. The caller sees the
                // wrapped exception and decides.
                throw new DataMappingException(methodName, innerEx);
            }
        }

        /// <summary>
        /// Mirrors ExecuteInTransaction for key-based actions, with the same ownership and rollback
        /// rules.
        /// </summary>
        protected void ExecuteKeyInTransaction(IDbTransaction transaction, Guid id, List<Action<Guid, IDbCommand>> actions, string methodName)
        {
            var ownsTransaction = transaction == null;
            try
            {
                if (transaction == null)
                {
                    transaction = connection.BeginTransaction();
                }
                actions.ForEach(delegate(Action<Guid, IDbCommand> action)
                {
                    using (var dbCommand = connection.CreateCommand())
                    {
                        dbCommand.Transaction = transaction;
                        action(id, dbCommand);
                        dbCommand.ExecuteNonQuery();
                    }
                });
                if (ownsTransaction)
                {
                    transaction.Commit();
                }
            }
            catch (Exception innerEx)
            {
                if (ownsTransaction && transaction != null)
                {
                    transaction.Rollback();
                }
                throw new DataMappingException(methodName, innerEx);
            }
        }

        /// <summary>
        /// Returns every row: no filter, no extra parameters, no limit.
        /// </summary>
        public IEnumerable<T0> GetWriteLog()
        {
            return WriteRecords(null);
        }

        /// <summary>
        /// Fixed parameters are bound before per-call ones. If both use the same name, both are
        /// added to the command. The list is fully built before the reader is disposed, so callers
        /// never hold an open reader.
        /// </summary>
        public IEnumerable<T0> WriteRecords(string where, Dictionary<string, object> parameters = null, int? top = null)
        {
            var text = BuildQuery(where, top);
            IDataReader dataReader = null;
            try
            {
                using (var dbCommand = connection.CreateCommand())
                {
                    dbCommand.CommandText = text;
                    AddParameters(dbCommand, QueryParameters);
                    AddParameters(dbCommand, parameters);
                    using (dataReader = dbCommand.ExecuteReader())
                    {
                        IEnumerable<T0> result;
                        result = ReadEntities(dataReader);
                        return result;
                    }
                }
            }
            catch (Exception ex)
            {
                if ((dataReader != null) && !dataReader.IsClosed)
                {
                    dataReader.Close();
                }
                throw new DataMappingException(StringTable.QueryFailedMessage(), ex);
            }
        }

        /// <summary>
        /// A null dictionary adds nothing, which lets callers pass optional parameter sets straight
        /// through.
        /// </summary>
        protected void AddParameters(IDbCommand command, Dictionary<string, object> parameters)
        {
            if (parameters == null)
            {
                return;
            }
            foreach (var keyValuePair in parameters)
            {
                // Bool, string and Guid values get an explicit type; null becomes DBNull and every
                // other type is left for the provider to infer.
                if (keyValuePair.Value is bool)
                {
                    command.Parameters.Add(CreateParameter(command, keyValuePair.Key, DbType.Boolean, keyValuePair.Value));
                }
                else if (keyValuePair.Value is string)
                {
                    command.Parameters.Add(CreateParameter(command, keyValuePair.Key, DbType.String, keyValuePair.Value));
                }
                else if (keyValuePair.Value is Guid)
                {
                    command.Parameters.Add(CreateParameter(command, keyValuePair.Key, DbType.Guid, keyValuePair.Value));
                }
                else
                {
                    var dbDataParameter = command.CreateParameter();
                    dbDataParameter.ParameterName = keyValuePair.Key;
                    dbDataParameter.Value = keyValuePair.Value ?? DBNull.Value;
                    command.Parameters.Add(dbDataParameter);
                }
            }
        }

        /// <summary>
        /// Unlike the fallback branch of AddParameters, this stores the value as given, so a null
        /// is not turned into DBNull here.
        /// </summary>
        public static IDbDataParameter CreateParameter(IDbCommand command, string field, DbType dbType, object value)
        {
            var dbDataParameter = command.CreateParameter();
            dbDataParameter.ParameterName = field;
            dbDataParameter.DbType = dbType;
            dbDataParameter.Value = value;
            return dbDataParameter;
        }

        /// <summary>
        /// A missing column (the indexer throws) and a DBNull value both come back as null, so
        /// callers cannot tell them apart.
        /// </summary>
        public object GetColumnValue(string column, IDataReader reader)
        {
            try
            {
                var o = reader[column];
                if (o is DBNull)
                {
                    o = null;
                }
                return o;
            }
            catch
            {
            }
            return null;
        }

        /// <summary>
        /// Turns null into an empty string and passes any other value through unchanged.
        /// </summary>
        public static string NullToEmpty(string value)
        {
            if (value != null)
            {
                return value;
            }
            return string.Empty;
        }

        /// <summary>
        /// Null becomes DBNull.Value for binding, while 5 stays 5.
        /// </summary>
        public static object ToDbValue(int? value)
        {
            if (value.HasValue)
            {
                return value.Value;
            }
            return DBNull.Value;
        }
    }
}
