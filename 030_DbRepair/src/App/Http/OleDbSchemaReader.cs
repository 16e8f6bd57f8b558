/*
 * Reads the schema of an OLE DB database into a single DbInfo model: tables with their columns and
 * primary keys, unique keys, foreign keys, non-key indexes and views. ReadSchema runs a fixed
 * sequence of steps, each querying the shared connection through OLE DB schema rowsets or a
 * KeyInfo reader and writing into the same DbInfo. Table loading must come first because the
 * unique-key and foreign-key steps iterate dbInfo.Tables. Foreign keys must be loaded before
 * indexes because the index step skips any index that has a foreign key's name. The table,
 * unique-key and index steps skip names starting with configured prefixes.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Linq;
using App.StringTables;

namespace App.Http
{
    public class OleDbSchemaReader
    {
        /// <summary>
        /// Only used here, never opened or closed, so it must already be open: GetOleDbSchemaTable
        /// and ExecuteReader fail on a closed connection.
        /// </summary>
        private OleDbConnection _connection;

        public OleDbSchemaReader(OleDbConnection connection)
        {
            _connection = connection;
        }

        public DbRepair.SchemaCompare.Models.DbInfo ReadSchema()
        {
            var dbInfo = new DbRepair.SchemaCompare.Models.DbInfo();

            TableInfo(dbInfo);

            var uniqueKeys = UniqueKeyInfo();

            // Attaches unique keys to the tables loaded above; a table without a qualifying index
            // keeps its existing UniqueKeys value.
            TableColumnInfo(dbInfo, uniqueKeys);

            // Has to run before IndexInfo, which builds its name lookup from dbInfo.ForeignKeys.
            ForeignKeyInfo(dbInfo);

            IndexInfo(dbInfo);

            ViewInfo(dbInfo);

            return dbInfo;
        }

        private void TableInfo(DbRepair.SchemaCompare.Models.DbInfo dbInfo)
        {
            var schemaGuid = OleDbSchemaGuid.Tables;

            // Tables rowset restrictions are catalog, schema, table name and table type; only the
            // fourth is set, so the listing is filtered by table type alone.
            var schemaOption = new object[4] { null, null,
                                               null, StringTable.CachedString290() };

            DataTable scehmaTable = _connection.GetOleDbSchemaTable(schemaGuid, schemaOption);

            var lstTables = new List<DbRepair.SchemaCompare.Models.DbTableInfo>();
            foreach (DataRow schemaRow in scehmaTable.Rows)
            {
                string tableName = schemaRow[StringTable.CachedString291()].ToString();

                // Tables with this prefix are skipped entirely, so they get no columns, primary
                // key, unique keys or foreign keys either, since later steps walk dbInfo.Tables.
                if (tableName.StartsWith(StringTable.CachedString292()))
                    continue;

                var tableInfo = new DbRepair.SchemaCompare.Models.DbTableInfo();
                tableInfo.Name = tableName;

                // Each table costs one command execution plus two schema rowset reads.
                TableColumnInfo(tableInfo);

                PrimaryKeyInfo(tableInfo);

                lstTables.Add(tableInfo);
            }

            dbInfo.Tables = lstTables;
        }

        private void TableColumnInfo(DbRepair.SchemaCompare.Models.DbTableInfo tableInfo)
        {
            DataRow[] schemaInfoRows = GetTableSchemaInfo(tableInfo.Name);

            DataRow[] columnRows = GetTableColumnRows(tableInfo.Name);

            // Rows from the two sources are paired by position, so both arrays must list the same
            // columns in the same order; each comes from Select with a filter and a sort order,
            // and the pairing relies on those orders matching. If columnRows is shorter,
            // columnRows[i] throws IndexOutOfRangeException.
            for (int i = 0; i < schemaInfoRows.Length; i++)
            {
                DataRow schemaRow = schemaInfoRows[i];
                DataRow columnRow = columnRows[i];

                var columnInfo = new DbRepair.SchemaCompare.Models.DbColumnInfo();
                columnInfo.Name = schemaRow[StringTable.CachedString293()].ToString();

                // These casts unbox, so a provider value of a different boxed type throws
                // InvalidCastException and aborts the read.
                columnInfo.IsAutoIncrement = (bool)schemaRow[StringTable.CachedString294()];
                var oleDbType = (OleDbType)schemaRow[StringTable.CachedString295()];
                // Auto-increment columns get a fixed type name and never reach GetDataType, so
                // they cannot hit its NotSupportedException.
                if (columnInfo.IsAutoIncrement)
                {
                    columnInfo.Type = StringTable.CachedString296();
                }
                else
                {
                    columnInfo.Type = GetDataType(oleDbType);
                }

                // Size is set only for the two wide-character types; other types leave it at its
                // default.
                if (oleDbType == OleDbType.VarWChar || oleDbType == OleDbType.WChar)
                {
                    columnInfo.Size = (int)schemaRow[StringTable.CachedString297()];
                }

                if (!schemaRow.IsNull(StringTable.CachedString298()))
                {
                    // Scale arrives as a boxed short; scale 2 gives Numberscale 2, while 0 or
                    // DBNull leaves Numberscale unset.
                    short numberscale = (short)schemaRow[StringTable.CachedString298()];
                    if (numberscale > 0)
                        columnInfo.Numberscale = (int)numberscale;
                }

                // Nullability and default come from the Columns rowset row, not from the reader's
                // schema row.
                columnInfo.Nullable = (bool)columnRow[StringTable.CachedString299()];

                if (!columnRow.IsNull(StringTable.CachedString300()))
                {
                    // Stored as the raw provider object without conversion.
                    columnInfo.DefaultValue = columnRow[StringTable.CachedString300()];
                }

                tableInfo.Columns.Add(columnInfo);
            }
        }

        private DataRow[] GetTableSchemaInfo(string tableName)
        {
            DataRow[] schemaInfoRows = null;

            using (OleDbCommand command = _connection.CreateCommand())
            {
                string cmdText = string.Empty;
                // The table name is placed into the command text with string.Format, and the
                // reader runs with KeyInfo so the provider fills the key-related schema columns.
                cmdText = string.Format(StringTable.CachedString301(), tableName);
                command.CommandText = cmdText;

                IDataReader reader = null;

                using (OleDbDataReader dataReader = command.ExecuteReader(CommandBehavior.KeyInfo))
                {
                    reader = dataReader;

                    // GetSchemaTable returns a separate DataTable, so the selected rows stay
                    // usable after the reader is disposed.
                    schemaInfoRows = reader.GetSchemaTable().Select(StringTable.CachedString21(), StringTable.CachedString302());

                    reader.Close();
                }
            }

            return schemaInfoRows;
        }

        private DataRow[] GetTableColumnRows(string tableName)
        {
            var schemaGuid = OleDbSchemaGuid.Columns;

            // Catalog, schema and table-name restrictions limit the rowset to this table's
            // columns.
            var schemaOption = new object[3] { null, null,
                                               tableName };
            DataTable scehmaTable = _connection.GetOleDbSchemaTable(schemaGuid, schemaOption);

            return scehmaTable.Select(StringTable.CachedString21(), StringTable.CachedString303());
        }

        private string GetDataType(OleDbType oleDbType)
        {
            // Any type not listed throws NotSupportedException, which is not caught and ends the
            // whole ReadSchema call. The three binary types share one name.
            switch (oleDbType)
            {
                case OleDbType.Integer:
                    return StringTable.CachedString304();
                case OleDbType.SmallInt:
                    return StringTable.CachedString305();
                case OleDbType.UnsignedTinyInt:
                    return StringTable.CachedString306();
                case OleDbType.Guid:
                    return StringTable.CachedString307();
                case OleDbType.VarWChar:
                    return StringTable.CachedString308();
                case OleDbType.LongVarWChar:
                    return StringTable.CachedString309();
                case OleDbType.Boolean:
                    return StringTable.CachedString310();
                case OleDbType.Currency:
                    return StringTable.CachedString311();
                case OleDbType.Date:
                    return StringTable.CachedString312();
                case OleDbType.Double:
                    return StringTable.CachedString313();
                case OleDbType.Binary:
                case OleDbType.VarBinary:
                case OleDbType.LongVarBinary:
                    return StringTable.CachedString314();
                case OleDbType.WChar:
                    return StringTable.CachedString315();
                default:
                    throw new NotSupportedException(StringTable.CachedString316());
            }
        }

        private void PrimaryKeyInfo(DbRepair.SchemaCompare.Models.DbTableInfo tableInfo)
        {
            var schemaGuid = OleDbSchemaGuid.Primary_Keys;

            var schemaOption = new object[3] { null, null,
                                               tableInfo.Name };
            DataTable scehmaTable = _connection.GetOleDbSchemaTable(schemaGuid, schemaOption);

            DbRepair.SchemaCompare.Models.DbKey primaryKey = null;
            // With no rows, PrimaryKey is set to null explicitly, overwriting any earlier value.
            if (scehmaTable.Rows.Count > 0)
            {
                primaryKey = new DbRepair.SchemaCompare.Models.DbKey();
                // The key name comes from the first row, and each row adds one column in rowset
                // order; a two-column key yields two rows and Columns of length 2.
                primaryKey.Name = scehmaTable.Rows[0][StringTable.CachedString317()].ToString();

                var lstColumns = new List<string>();
                foreach (DataRow schemaRow in scehmaTable.Rows)
                {
                    lstColumns.Add(schemaRow[StringTable.CachedString318()].ToString());
                }

                primaryKey.Columns = lstColumns.ToArray();
            }

            tableInfo.PrimaryKey = primaryKey;
        }

        private Dictionary<string, List<DbRepair.SchemaCompare.Models.DbKey>> UniqueKeyInfo()
        {
            // Four null restrictions return every index in the database.
            var indexesSchema = _connection.GetOleDbSchemaTable(OleDbSchemaGuid.Indexes, new object[4]);

            var candidateUKs = new Dictionary<string, DbRepair.SchemaCompare.Models.DbKey>();
            var candidateUKsRef = new Dictionary<string, string>();
            var uniqueKeys = new Dictionary<string, List<DbRepair.SchemaCompare.Models.DbKey>>();

            foreach (DataRow row in indexesSchema.Rows)
            {
                string indexName = row[StringTable.CachedString319()].ToString();
                string columnName = row[StringTable.CachedString318()].ToString();
                string tableName = row[StringTable.CachedString291()].ToString();
                bool primaryKeyFlag = (bool)row[StringTable.CachedString320()];
                bool ignoreNulls = (bool)row[StringTable.CachedString321()];

                // Keeps only rows with primaryKeyFlag set and ignoreNulls clear, on tables without
                // the prefix.
                if (!primaryKeyFlag || ignoreNulls || tableName.StartsWith(StringTable.CachedString322()))
                    continue;

                DbRepair.SchemaCompare.Models.DbKey DbKey;
                // Rows are grouped by index name alone. Rows with the same index name on two
                // tables therefore merge into one DbKey, recorded under the table seen first.
                if (!candidateUKs.ContainsKey(row[StringTable.CachedString319()].ToString()))
                {
                    DbKey = new DbRepair.SchemaCompare.Models.DbKey();
                    DbKey.Name = indexName;
                    DbKey.Columns = new List<string> { columnName };
                    candidateUKs.Add(indexName, DbKey);
                    candidateUKsRef.Add(indexName, tableName);
                } 
                else
                {
                    DbKey = candidateUKs[indexName];
                    (DbKey.Columns as List<string>).Add(columnName);
                }
            }

            // Regroups the keys by owning table; indexes X and Y both on table T give
            // uniqueKeys["T"] = [X, Y].
            foreach (string candidateUKName in candidateUKsRef.Keys)
            {
                var candidateUK = candidateUKs[candidateUKName];
                var referencedTableName = candidateUKsRef[candidateUKName];

                if (uniqueKeys.ContainsKey(referencedTableName))
                {
                    uniqueKeys[referencedTableName].Add(candidateUK);
                }
                else
                {
                    uniqueKeys.Add(referencedTableName, new List<DbRepair.SchemaCompare.Models.DbKey> { candidateUK });
                }
            }

            return uniqueKeys;
        }

        private void TableColumnInfo(DbRepair.SchemaCompare.Models.DbInfo dbInfo, Dictionary<string, List<DbRepair.SchemaCompare.Models.DbKey>> uniqueKeys)
        {
            // Reads the index rowset again here and uses that result for the assignment.
            Dictionary<string, List<DbRepair.SchemaCompare.Models.DbKey>> fieldUK = UniqueKeyInfo();

            foreach (DbRepair.SchemaCompare.Models.DbTableInfo table in dbInfo.Tables)
            {
                 // Lookup uses the default comparer, so table names must match exactly, including
                 // case.
                 if (fieldUK.ContainsKey(table.Name))
                    table.UniqueKeys = fieldUK[table.Name];
            }
        }

        private void ForeignKeyInfo(DbRepair.SchemaCompare.Models.DbInfo dbInfo)
        {
            foreach (DbRepair.SchemaCompare.Models.DbTableInfo tableInfo in dbInfo.Tables)
            {
                string tableName = tableInfo.Name;

                var schemaGuid = OleDbSchemaGuid.Foreign_Keys;

                // In OLE DB the first three Foreign_Keys restrictions describe the primary-key
                // table, so this lists keys whose referenced table is the current one.
                var schemaOption = new object[3] { null, null,
                                               tableName };
                DataTable scehmaTable = _connection.GetOleDbSchemaTable(schemaGuid, schemaOption);

                var fkDict = new Dictionary<string, DbRepair.SchemaCompare.Models.DbForeignKey>();
                foreach (DataRow foreignkeyRow in scehmaTable.Rows)
                {
                    // Repeats the restriction row by row, so only rows whose primary table equals
                    // tableName exactly are used.
                    if (foreignkeyRow[StringTable.CachedString323()].ToString() == tableName)
                    {
                        string fkName = foreignkeyRow[StringTable.CachedString324()].ToString();

                        // A multi-column foreign key arrives as one row per column pair. Grouping
                        // by name within this table joins them, so two rows of key F give one
                        // DbForeignKey with two pairs.
                        if (fkDict.ContainsKey(fkName))
                        {
                            var lst = fkDict[fkName].Columns as List<KeyValuePair<string, string>>;

                            string foreignkeyCol = foreignkeyRow[StringTable.CachedString325()].ToString();

                            string primarykeyCol = foreignkeyRow[StringTable.CachedString326()].ToString();

                            // Each pair holds the primary column as key and the foreign column as
                            // value.
                            lst.Add(new KeyValuePair<string, string>(primarykeyCol, foreignkeyCol));
                        }
                        else
                        {
                            var fk = new DbRepair.SchemaCompare.Models.DbForeignKey();
                            fk.Name = fkName;
                            fk.ForeignTableName = foreignkeyRow[StringTable.CachedString327()].ToString();
                            fk.PrimaryTableName = foreignkeyRow[StringTable.CachedString323()].ToString();
                            string foreignkeyCol = foreignkeyRow[StringTable.CachedString325()].ToString();

                            string primarykeyCol = foreignkeyRow[StringTable.CachedString326()].ToString();

                            List<KeyValuePair<string, string>> l = new List<KeyValuePair<string, string>>();
                            l.Add(new KeyValuePair<string, string>(primarykeyCol, foreignkeyCol));
                            fk.Columns = l;

                            // Delete and update rules are set only when present, stored as text.
                            if (!foreignkeyRow.IsNull(StringTable.CachedString328()))
                                fk.OnDelete = foreignkeyRow[StringTable.CachedString328()].ToString();

                            if (!foreignkeyRow.IsNull(StringTable.CachedString329()))
                                fk.OnUpdate = foreignkeyRow[StringTable.CachedString329()].ToString();

                            fkDict.Add(fkName, fk);
                        }
                    }
                }

                // Appends, so dbInfo.ForeignKeys accumulates across all tables.
                dbInfo.ForeignKeys.AddRange(fkDict.Values);
            }
        }

        private void IndexInfo(DbRepair.SchemaCompare.Models.DbInfo dbInfo)
        {
            var schemaGuid = OleDbSchemaGuid.Indexes;

            var schemaOption = new object[3];
            DataTable scehmaTable = _connection.GetOleDbSchemaTable(schemaGuid, schemaOption);

            // ToDictionary throws ArgumentException if two foreign keys share a name. The map
            // serves only to skip indexes whose name matches a foreign key.
            var uk = dbInfo.ForeignKeys.ToDictionary(x => x.Name, x => x);

            var indexDict = new Dictionary<string, DbRepair.SchemaCompare.Models.DbIndex>();
            foreach (DataRow schemaRow in scehmaTable.Rows)
            {
                // Excluded PK Index and UK Index

                string tableName = schemaRow[StringTable.CachedString291()].ToString();

                string indexName = schemaRow[StringTable.CachedString319()].ToString();

                bool primaryKeyFlag = (bool)schemaRow[StringTable.CachedString320()];

                bool ignoreNulls = (bool)schemaRow[StringTable.CachedString321()];

                // UniqueKeyInfo already took the rows with primaryKeyFlag set, so only unflagged
                // rows become indexes here. Rows with ignoreNulls set are dropped by both steps.
                if (primaryKeyFlag || ignoreNulls || tableName.StartsWith(StringTable.CachedString322()))
                    continue;

                // An index that has a foreign key's name is not reported as an index.
                if (uk.ContainsKey(indexName))
                    continue;

                DbRepair.SchemaCompare.Models.DbIndex index = null;

                string column = schemaRow[StringTable.CachedString318()].ToString();

                var ordinal = (short)schemaRow[StringTable.CachedString330()];

                var isAscendingSorting = true;

                // Value 1 means ascending and 2 descending; any other value keeps the ascending
                // default.
                if (ordinal == 1)
                {
                    isAscendingSorting = true;
                }
                else if (ordinal == 2)
                {
                    isAscendingSorting = false;
                }
                
                // The NUL separator keeps pairs apart that plain concatenation would merge, such
                // as table "AB" with index "C" versus table "A" with index "BC". Same-named
                // indexes on different tables also stay separate.
                string indexKey = tableName + "\0" + indexName;
                if (!indexDict.ContainsKey(indexKey))
                {
                    index = new DbRepair.SchemaCompare.Models.DbIndex();
                    index.Name = indexName;
                    index.TableName = tableName;
                    index.IsPrimary = false;

                    // IndexNulls comes from the first row of each index only, and is assigned only
                    // when the value is defined in the enum; otherwise it keeps its default.
                    int indexDbIndexNullValue = (int)schemaRow[StringTable.CachedString331()];
                    if (Enum.IsDefined(typeof(DbRepair.SchemaCompare.Models.IndexNulls), indexDbIndexNullValue))
                    {
                        index.IndexNulls = (DbRepair.SchemaCompare.Models.IndexNulls)indexDbIndexNullValue;
                    }

                    List<DbRepair.SchemaCompare.Models.DbIndexColumn> lstColumn = new List<DbRepair.SchemaCompare.Models.DbIndexColumn>();
                    lstColumn.Add(new DbRepair.SchemaCompare.Models.DbIndexColumn() { Name = column, IsAscendingSorting = isAscendingSorting });

                    index.Columns = lstColumn;

                    indexDict.Add(indexKey, index);
                }
                else
                {
                    // Later rows of the same index append their column in rowset order.
                    index = indexDict[indexKey];
                    (index.Columns as List<DbRepair.SchemaCompare.Models.DbIndexColumn>).Add(new DbRepair.SchemaCompare.Models.DbIndexColumn() { Name = column, IsAscendingSorting = isAscendingSorting });
                }
            }

            // Index order follows the dictionary's enumeration of first-seen keys.
            dbInfo.Indexes = indexDict.Values.ToList();
        }

        private void ViewInfo(DbRepair.SchemaCompare.Models.DbInfo dbInfo)
        {
            var schemaGuid = OleDbSchemaGuid.Views;

            // Null restrictions return all views. Unlike tables and indexes, views get no prefix
            // filter.
            var schemaOption = new object[3];
            DataTable scehmaTable = _connection.GetOleDbSchemaTable(schemaGuid, schemaOption);
            foreach (DataRow schemaRow in scehmaTable.Rows)
            {
                var table = new DbRepair.SchemaCompare.Models.DbView();
                table.Name = schemaRow[StringTable.CachedString291()].ToString();
                table.Command = schemaRow[StringTable.CachedString332()].ToString();
                dbInfo.Views.Add(table);
            }
        }
    }
}
