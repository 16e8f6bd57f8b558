/*
 * Wraps one database table reached through OLE DB so two databases can be synced. It loads the
 * table's rows and schema, indexes rows by a composite key string, and compares its rows with
 * another TableSync to find rows missing there or rows that differ. Changes are written back
 * through generated INSERT, UPDATE and DELETE commands. Most properties build their value on first
 * read and cache it in a protected field, so later reads return the same table, array or SQL text.
 * Every load and command uses the connection and transaction held by DB, and SetKeys swaps the key
 * names and clears the caches built from them.
 */
namespace DataAccess
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.OleDb;
    using System.Linq;
    
    
    internal class TableSync
    {
        
        /// <summary>
        /// Cached result of LoadFullData, holding every row plus the source schema; null until
        /// TableSource is first read.
        /// </summary>
        protected System.Data.DataTable FullData;
        
        /// <summary>
        /// Schema-only table loaded separately from FullData, so Columns, Keys and the SQL builders
        /// can run without reading any rows.
        /// </summary>
        protected System.Data.DataTable SchemaData;
        
        /// <summary>
        /// One ColumnSync per schema column in schema order; passed to RowSyncUpdate.GetDiff when
        /// rows are compared.
        /// </summary>
        protected GALRIRIX.SyncData.ColumnSync[] ColumnSyncs;
        
        /// <summary>
        /// Key column names, taken from the schema primary key unless SetKeys assigned them first.
        /// </summary>
        protected string[] KeyNames;
        
        /// <summary>
        /// Maps the key string from BuildKeyValue to the first row in TableSource that has that
        /// key.
        /// </summary>
        protected System.Collections.Generic.Dictionary<string, System.Data.DataRow> KeyIndex;
        
        protected string InsertSql;
        
        protected System.Data.OleDb.OleDbParameter[] ParameterList;
        
        protected string DeleteSql;
        
        /// <summary>
        /// Shared by all instances; RunCommand writes each executed statement here.
        /// </summary>
        protected static log4net.ILog Log = log4net.LogManager.GetLogger(typeof(TableSync));
        
        public TableSync(string name, Persistence.DatabaseBase db)
        {
            this.Name = name;
            this.DB = db;
        }
        
        public string Name { get; protected set; }
        
        public System.Data.DataTable TableSource
        {
            get
            {
                return this.LoadFullData();
            }
        }
        
        public System.Data.DataTable TableSchema
        {
            get
            {
                return this.LoadSchema();
            }
        }
        
        public string[] Keys
        {
            get
            {
                return this.BuildKeyNames();
            }
        }
        
        public System.Collections.Generic.Dictionary<string, System.Data.DataRow> HashKeys
        {
            get
            {
                return this.BuildKeyIndex();
            }
        }
        
        public System.Data.DataColumnCollection Columns
        {
            get
            {
                // Columns come from the schema-only table, so reading them loads no data rows.
                return this.TableSchema.Columns;
            }
        }
        
        public GALRIRIX.SyncData.ColumnSync[] ColumnsSync
        {
            get
            {
                return this.BuildColumnSyncs();
            }
        }
        
        protected Persistence.DatabaseBase DB { get; set; }
        
        public string InsertCommand
        {
            get
            {
                return this.BuildInsertCommand();
            }
        }
        
        public System.Data.OleDb.OleDbParameter[] Parameters
        {
            get
            {
                return this.BuildParameters();
            }
        }
        
        public string QuereDeleteByKeys
        {
            get
            {
                return this.BuildDeleteCommand();
            }
        }
        
        /// <summary>
        /// Fills the table with every row from the adapter's select, then applies the source schema
        /// (primary key and column constraints) to that same table. The result is kept for the life
        /// of the instance, so later changes in the database are not seen.
        /// </summary>
        protected System.Data.DataTable LoadFullData()
        {
            if ((this.FullData == null))
            {
                System.Data.DataTable table = new System.Data.DataTable(this.Name);
                System.Data.OleDb.OleDbDataAdapter adapter = this.CreateAdapter();
                adapter.Fill(table);
                adapter.FillSchema(table, SchemaType.Source);
                this.FullData = table;
            }
            return this.FullData;
        }
        
        protected System.Data.DataTable LoadSchema()
        {
            if ((this.SchemaData == null))
            {
                System.Data.DataTable table = new System.Data.DataTable(this.Name);
                System.Data.OleDb.OleDbDataAdapter adapter = this.CreateAdapter();
                adapter.FillSchema(table, SchemaType.Source);
                this.SchemaData = table;
            }
            return this.SchemaData;
        }
        
        /// <summary>
        /// Wraps each schema column in a ColumnSync, keeping the schema column order.
        /// </summary>
        protected GALRIRIX.SyncData.ColumnSync[] BuildColumnSyncs()
        {
            if ((this.ColumnSyncs == null))
            {
                System.Collections.Generic.List<GALRIRIX.SyncData.ColumnSync> list = new System.Collections.Generic.List<GALRIRIX.SyncData.ColumnSync>();
                foreach (System.Data.DataColumn column in this.Columns)
                {
                    list.Add(new GALRIRIX.SyncData.ColumnSync(column));
                }
                this.ColumnSyncs = list.ToArray();
            }
            return this.ColumnSyncs;
        }
        
        /// <summary>
        /// Uses the primary key that FillSchema found. A table without a primary key gives an empty
        /// array, so every key string is empty and the key index stays empty.
        /// </summary>
        protected string[] BuildKeyNames()
        {
            if ((this.KeyNames == null))
            {
                this.KeyNames = this.TableSchema.PrimaryKey.Select(column => column.ColumnName).ToArray();
            }
            return this.KeyNames;
        }
        
        protected System.Collections.Generic.Dictionary<string, System.Data.DataRow> BuildKeyIndex()
        {
            if ((this.KeyIndex == null))
            {
                this.KeyIndex = new System.Collections.Generic.Dictionary<string, System.Data.DataRow>();
                foreach (System.Data.DataRow row in this.TableSource.Rows)
                {
                    string key = this.BuildKeyValue(row);
                    // A key string is empty only when Keys is empty, because each key adds at
                    // least a ';'. For duplicate keys only the first row is kept, so FindRow never
                    // returns the later ones.
                    if (((string.IsNullOrEmpty(key) == false) 
                                && (this.KeyIndex.ContainsKey(key) == false)))
                    {
                        this.KeyIndex.Add(key, row);
                    }
                }
            }
            return this.KeyIndex;
        }
        
        /// <summary>
        /// Joins each key value's text with a trailing ';'. For example, keys Id and Code with
        /// values 5 and "A" give "5;A;", and a DBNull value adds only the separator. The row must
        /// have a column named after every key, whatever table it comes from.
        /// </summary>
        protected string BuildKeyValue(System.Data.DataRow row)
        {
            System.Text.StringBuilder builder = new System.Text.StringBuilder();
            foreach (string key in this.Keys)
            {
                builder.Append(row[key].ToString() + ";");
            }
            return builder.ToString();
        }
        
        protected string BuildInsertCommand()
        {
            if ((this.InsertSql == null))
            {
                System.Text.StringBuilder names = new System.Text.StringBuilder();
                System.Text.StringBuilder values = new System.Text.StringBuilder();
                foreach (System.Data.DataColumn column in this.Columns)
                {
                    names.Append(("[" 
                                    + (column.ColumnName + "], ")));
                    values.Append(("@" 
                                    + (column.ColumnName + ", ")));
                }
                string columnList = names.ToString().TrimEnd(new char[] {
                        ' ',
                        ','});
                string valueList = values.ToString().TrimEnd(new char[] {
                        ' ',
                        ','});
                this.InsertSql = string.Format("INSERT INTO [{0}] ({1}) VALUES ({2})", this.Name, columnList, valueList);
            }
            return this.InsertSql;
        }
        
        /// <summary>
        /// Creates one typed parameter per schema column, in the same order as the INSERT
        /// placeholders. The OLE DB type is the DATA_TYPE of the row in DB.TableColumns whose
        /// TABLE_NAME and COLUMN_NAME match.
        /// </summary>
        protected System.Data.OleDb.OleDbParameter[] BuildParameters()
        {
            if ((this.ParameterList == null))
            {
                System.Collections.Generic.List<System.Data.OleDb.OleDbParameter> list = new System.Collections.Generic.List<System.Data.OleDb.OleDbParameter>();
                foreach (System.Data.DataColumn column in this.Columns)
                {
                    // Table and column names are matched by exact string equality.
                    System.Data.DataRow columnInfo = System.Linq.Enumerable.FirstOrDefault(System.Linq.Enumerable.Cast<System.Data.DataRow>(this.DB.TableColumns.Rows), row => ((row["TABLE_NAME"].ToString() == this.Name) 
                                && (row["COLUMN_NAME"].ToString() == column.ColumnName)));
                    list.Add(new System.Data.OleDb.OleDbParameter(("@" 
                                        + column.ColumnName), ((System.Data.OleDb.OleDbType)(columnInfo["DATA_TYPE"]))));
                }
                this.ParameterList = list.ToArray();
            }
            return this.ParameterList;
        }
        
        protected string BuildDeleteCommand()
        {
            if ((this.DeleteSql == null))
            {
                System.Text.StringBuilder condition = new System.Text.StringBuilder();
                if ((this.Keys.Length != 0))
                {
                    for (int i = 0; (i < (this.Keys.Length - 1)); i = (i + 1))
                    {
                        condition.Append(string.Format("{0} = @{0} AND ", this.Keys[i]));
                    }
                    condition.Append(string.Format("{0} = @{0}", this.Keys.Last()));
                }
                this.DeleteSql = string.Format("DELETE FROM [{0}] WHERE ({1})", this.Name, condition.ToString());
            }
            return this.DeleteSql;
        }
        
        public void SetKeys(string[] keys)
        {
            // Replaces the schema primary key and drops the key index so it is rebuilt with the
            // new keys. The delete SQL text is also dropped so it is rebuilt with the new keys.
            this.KeyNames = keys;
            this.KeyIndex = null;
            this.DeleteSql = null;
        }
        
        /// <summary>
        /// A fresh adapter is built on each call, so only the row states held in the cached
        /// TableSource decide what is written.
        /// </summary>
        public void SaveChanges()
        {
            System.Data.OleDb.OleDbDataAdapter adapter = this.CreateAdapter();
            adapter.Update(this.TableSource);
        }
        
        public void SaveColumnSync(GALRIRIX.SyncData.ColumnSync[] columns)
        {
            this.DB.CreateTable(this.Name, columns.ToArray());
        }
        
        public bool ContainsRow(System.Data.DataRow row)
        {
            return (this.FindRow(row) != null);
        }
        
        /// <summary>
        /// Builds the key string from this table's Keys, so a row from another table must carry the
        /// same key column names. Returns null when no row has that key.
        /// </summary>
        public System.Data.DataRow FindRow(System.Data.DataRow row)
        {
            string key = this.BuildKeyValue(row);
            System.Data.DataRow found = null;
            this.HashKeys.TryGetValue(key, out found);
            return found;
        }
        
        /// <summary>
        /// Collects rows of this table whose key is not found in other. Each row is wrapped in a
        /// new T created through its parameterless constructor.
        /// </summary>
        public T[] GetNewRows<T>(TableSync other) where T : GALRIRIX.SyncData.RowSync
        {
            System.Collections.Generic.List<T> list = new System.Collections.Generic.List<T>();
            foreach (System.Data.DataRow row in this.TableSource.Rows)
            {
                if ((other.ContainsRow(row) == false))
                {
                    T item = System.Activator.CreateInstance<T>();
                    item.Row = row;
                    list.Add(item);
                }
            }
            return list.ToArray();
        }
        
        /// <summary>
        /// For each row whose key also exists in other, asks RowSyncUpdate.GetDiff for the
        /// difference between other's row and this row over this table's columns. A null diff is
        /// dropped, and rows missing in other are skipped here.
        /// </summary>
        public GALRIRIX.SyncData.RowSyncUpdate[] GetNewRows(TableSync other)
        {
            System.Collections.Generic.List<GALRIRIX.SyncData.RowSyncUpdate> list = new System.Collections.Generic.List<GALRIRIX.SyncData.RowSyncUpdate>();
            foreach (System.Data.DataRow row in this.TableSource.Rows)
            {
                System.Data.DataRow otherRow = other.FindRow(row);
                if ((otherRow != null))
                {
                    GALRIRIX.SyncData.RowSyncUpdate diff = GALRIRIX.SyncData.RowSyncUpdate.GetDiff(otherRow, row, this.ColumnsSync);
                    if ((diff != null))
                    {
                        list.Add(diff);
                    }
                }
            }
            return list.ToArray();
        }
        
        public System.Data.OleDb.OleDbDataAdapter CreateAdapter()
        {
            // The adapter's commands run on DB's current connection and inside its current
            // transaction.
            return CreateDataAdapter(this.Name, this.DB.Connection, this.DB.Transaction);
        }
        
        public string BuildUpdateCommand(string[] fields)
        {
            System.Text.StringBuilder assignments = new System.Text.StringBuilder();
            System.Text.StringBuilder condition = new System.Text.StringBuilder();
            foreach (string field in fields)
            {
                assignments.AppendFormat("[{0}] = @{0}, ", field);
            }
            if ((this.Keys.Length != 0))
            {
                for (int i = 0; (i < (this.Keys.Length - 1)); i = (i + 1))
                {
                    condition.Append(string.Format("{0} = @{0} AND ", this.Keys[i]));
                }
                condition.Append(string.Format("{0} = @{0}", this.Keys.Last()));
            }
            string assignmentList = assignments.ToString().TrimEnd(new char[] {
                        ' ',
                        ','});
            return string.Format("UPDATE [{0}] SET {1} WHERE {2}", this.Name, assignmentList, condition.ToString());
        }
        
        /// <summary>
        /// Adds the @ prefix if it is missing and finds the template by case-sensitive name. It
        /// returns a new parameter with the same name and type, because an OleDbParameter can
        /// belong to only one command's collection and the cached templates must stay free.
        /// </summary>
        private System.Data.OleDb.OleDbParameter CloneParameter(string name)
        {
            string parameterName = name;
            if ((parameterName.StartsWith("@") == false))
            {
                parameterName = ("@" + parameterName);
            }
            System.Data.OleDb.OleDbParameter template = this.Parameters.FirstOrDefault(parameter => (string.Compare(parameter.ParameterName, parameterName) == 0));
            return new System.Data.OleDb.OleDbParameter(template.ParameterName, template.OleDbType);
        }
        
        private System.Data.OleDb.OleDbParameter CreateParameter(string name, object value)
        {
            System.Data.OleDb.OleDbParameter parameter = this.CloneParameter(name);
            parameter.Value = value;
            return parameter;
        }
        
        /// <summary>
        /// values must hold one entry per schema column, in schema order. OLE DB binds parameters
        /// by position, so this order must match the INSERT placeholders.
        /// </summary>
        public void InsertRow(object[] values)
        {
            System.Data.OleDb.OleDbCommand command = new System.Data.OleDb.OleDbCommand(this.InsertCommand, this.DB.Connection, this.DB.Transaction);
            for (int i = 0; (i < this.Parameters.Length); i = (i + 1))
            {
                command.Parameters.Add(CreateParameter(this.Parameters[i].ParameterName, values[i]));
            }
            this.RunCommand(command);
        }
        
        /// <summary>
        /// keyValues must follow the order of Keys, for example as returned by GetKeyValues.
        /// </summary>
        public void DeleteByKeys(object[] keyValues)
        {
            System.Data.OleDb.OleDbCommand command = new System.Data.OleDb.OleDbCommand(this.QuereDeleteByKeys, this.DB.Connection, this.DB.Transaction);
            for (int i = 0; (i < this.Keys.Length); i = (i + 1))
            {
                command.Parameters.Add(CreateParameter(this.Keys[i], keyValues[i]));
            }
            this.RunCommand(command);
        }
        
        /// <summary>
        /// Parameters are added fields first, then keys, matching the SET-then-WHERE placeholder
        /// order from BuildUpdateCommand, because OLE DB binds them by position.
        /// </summary>
        public void ExecuteCommand(string commandText, string[] fields, object[] values, string[] keyFields, object[] keyValues)
        {
            System.Data.OleDb.OleDbCommand command = new System.Data.OleDb.OleDbCommand(commandText, this.DB.Connection, this.DB.Transaction);
            for (int i = 0; (i < values.Length); i = (i + 1))
            {
                command.Parameters.Add(CreateParameter(fields[i], values[i]));
            }
            for (int j = 0; (j < keyValues.Length); j = (j + 1))
            {
                command.Parameters.Add(CreateParameter(keyFields[j], keyValues[j]));
            }
            this.RunCommand(command);
        }
        
        /// <summary>
        /// Logs the statement with its values filled in, at debug level on success and at error
        /// level on failure, then rethrows the failure to the caller.
        /// </summary>
        private void RunCommand(System.Data.OleDb.OleDbCommand command)
        {
            try
            {
                command.ExecuteNonQuery();
                Log.Debug(this.FormatCommand(command));
            }
            catch (System.Exception ex)
            {
                Log.Error(this.FormatCommand(command), ex);
                throw ex;
            }
        }
        
        private string FormatCommand(System.Data.OleDb.OleDbCommand command)
        {
            string text = command.CommandText;
            if ((command.Parameters != null))
            {
                foreach (System.Data.OleDb.OleDbParameter parameter in command.Parameters)
                {
                    text = text.Replace(parameter.ParameterName, ((parameter.Value == null) ? string.Empty : parameter.Value.ToString()));
                }
            }
            return text;
        }
        
        /// <summary>
        /// Returns the row's key values in Keys order, the shape that DeleteByKeys expects.
        /// </summary>
        public object[] GetKeyValues(System.Data.DataRow row)
        {
            return GetValues(row, this.Keys);
        }
        
        /// <summary>
        /// Scans the rows in order and returns the first row where every field matches. An empty
        /// field list matches the first row; the result is null when nothing matches.
        /// </summary>
        public System.Data.DataRow FindRowByFields(GALRIRIX.SyncData.FieldValue[] fields)
        {
            foreach (System.Data.DataRow row in this.TableSource.Rows)
            {
                if (this.MatchesFields(row, fields))
                {
                    return row;
                }
            }
            return null;
        }
        
        private bool MatchesFields(System.Data.DataRow row, GALRIRIX.SyncData.FieldValue[] fields)
        {
            foreach (GALRIRIX.SyncData.FieldValue field in fields)
            {
                // Compares boxed values with Equals, so the types must match as well as the
                // values: an int 5 does not equal a long 5.
                if ((field.Value.Equals(row[field.Field]) == false))
                {
                    return false;
                }
            }
            return true;
        }
        
        public static System.Data.OleDb.OleDbDataAdapter CreateDataAdapter(string tableName, System.Data.OleDb.OleDbConnection connection, System.Data.OleDb.OleDbTransaction transaction)
        {
            System.Data.OleDb.OleDbCommand command = new System.Data.OleDb.OleDbCommand(GALRIRIX.SyncData.UtilsDatabase.GetQuerySelectTable(tableName), connection, transaction);
            System.Data.OleDb.OleDbDataAdapter adapter = new System.Data.OleDb.OleDbDataAdapter(command);
            // The command builder supplies the insert, update and delete commands that Update
            // uses, quoting names with square brackets.
            System.Data.OleDb.OleDbCommandBuilder builder = new System.Data.OleDb.OleDbCommandBuilder(adapter);
            builder.QuotePrefix = "[";
            builder.QuoteSuffix = "]";
            return adapter;
        }
        
        /// <summary>
        /// Returns the row's values for the given fields, in the order of fields.
        /// </summary>
        public static object[] GetValues(System.Data.DataRow row, string[] fields)
        {
            System.Collections.Generic.List<object> list = new System.Collections.Generic.List<object>();
            foreach (string field in fields)
            {
                list.Add(row[field]);
            }
            return list.ToArray();
        }
        
        public static GALRIRIX.SyncData.FieldValue[] GetFieldValues(System.Data.DataRow row, string[] fields)
        {
            System.Collections.Generic.List<GALRIRIX.SyncData.FieldValue> list = new System.Collections.Generic.List<GALRIRIX.SyncData.FieldValue>();
            foreach (string field in fields)
            {
                list.Add(new GALRIRIX.SyncData.FieldValue(field, row[field]));
            }
            return list.ToArray();
        }
    }
}
