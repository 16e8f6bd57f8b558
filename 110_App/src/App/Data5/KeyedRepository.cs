/*
 * Supplies the default setup shared by keyed entities: table name, insert, update and delete SQL,
 * an empty fixed parameter set, a row mapper for identifier, kind and label, and a delete action
 * that binds the id. Reads go through the base WriteRecords, with BuildQuery choosing a Postgres
 * or general row-limit format only when a limit is given. GetWriteTarget builds on this to fetch a
 * single row by id.
 */
using GARTARO.Data.CS.DebtorWorkers.Models;
using App.DocumentScanning;
using App.Resources;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace App.Data5
{
    public class KeyedRepository<T0> : RepositoryBase<T0> where T0 : EntityBase, new()
    {
        private string tableName;

        private Dictionary<string, object> queryParameters;

        private string insertSql;

        private string deleteSql;

        private string updateSql;

        public KeyedRepository(IDbConnection db) : base(db)
        {
            // Assigned through the virtual property, so a subclass override such as the bank
            // repository's stores the value in its own field.
            TableName = StringTable.DefaultTableName();
            // Registered before any subclass mapper, so identifier, kind and label are set before
            // derived fields on each row.
            rowMappers.Add(GetColumnValue);
            // This action replaces the command text with the delete-by-id SQL. DeleteSql itself
            // only reaches the executor as the label of a wrapped exception.
            deleteActions.Add(new Action<Guid, IDbCommand>(AddKeyParameter));
            InsertSql = StringTable.DefaultInsertSql();
            UpdateSql = StringTable.DefaultUpdateSql();
            DeleteSql = StringTable.DefaultDeleteSql();
            // Created here so that subclass constructors, which run after this one, can add fixed
            // parameters to it.
            QueryParameters = new Dictionary<string, object>();
        }

        public override T0 GetWriteTarget(Guid id)
        {
            var parameters = new Dictionary<string, object>();
            parameters.Add(StringTable.IdParameterName(), id);
            // Limited to one row. If no row matches, the result is null.
            return WriteRecords(StringTable.IdFilter(), parameters, 1).FirstOrDefault();
        }

        protected override string TableName
        {
            get { return tableName; }
            set { tableName = value; }
        }

        protected override Dictionary<string, object> QueryParameters
        {
            get { return queryParameters; }
            set { queryParameters = value; }
        }

        protected override string InsertSql
        {
            get { return insertSql; }
            set { insertSql = value; }
        }

        protected override string DeleteSql
        {
            get { return deleteSql; }
            set { deleteSql = value; }
        }

        protected override string UpdateSql
        {
            get { return updateSql; }
            set { updateSql = value; }
        }

        protected override string BuildQuery(string where, int? top)
        {
            string query;
            // The limit is placed by a dialect-specific format only when present. Without it, the
            // plain format is used, which has no limit slot.
            if (top.HasValue)
            {
                if (DatabaseHelpers.IsPostgres(connection))
                {
                    query = string.Format(StringTable.PostgresTopQueryFormat(),
                    TableName,
                    where,
                    top);
                }
                else
                {
                    query = string.Format(StringTable.TopQueryFormat(),
                    TableName,
                    where,
                    top);
                }
            }
            else
            {
                query = string.Format(StringTable.QueryFormat(),
                    TableName,
                    where);
            }
            // A null filter (as from GetWriteLog) removes the WHERE prefix from the formatted
            // text, leaving an unfiltered select.
            if (where == null)
            {
                query = query.Replace(StringTable.WhereClausePrefix(), string.Empty);
            }
            return query;
        }

        protected void AddKeyParameter(Guid id, IDbCommand command)
        {
            string text = StringTable.DeleteByIdSql();
            command.CommandText = text;
            command.Parameters.Add(CreateParameter(command, StringTable.IdParameterName(), DbType.Guid, id));
        }

        protected void GetColumnValue(T0 model,IDataReader dataReader)
        {
            try
            {
                // The primary id column is tried first. If it is missing or DBNull, the fallback
                // column is read instead.
                object o  = GetColumnValue(StringTable.LocalText698(), dataReader);
                if (o == null)
                {
                    o = GetColumnValue(StringTable.FallbackIdColumn(), dataReader);
                }
                // If both columns gave null, the cast throws, and the catch below leaves kind and
                // label unset for this row.
                model.Identifier = (Guid)o;
                o = GetColumnValue(StringTable.LocalText707(), dataReader);
                // Kind is held as a Guid, read as text, parsed, and then mapped to the kind value.
                model.Kind = KindGuidMap.ToKind(Guid.Parse(o.ToString()));
                model.Label = (GetColumnValue(StringTable.LabelColumn(), dataReader) as string);
            }
            catch
            {
            }
        }
    }
}
