/*
 * Builds parameterized INSERT, UPDATE and INSERT…SELECT commands on a given IDbConnection from
 * ADO.NET DataColumn metadata. The DataTable overloads filter the table's columns and delegate to
 * the name-based overloads. Those overloads create the command from the connection, join column
 * names with "@"-prefixed parameter names, and register one parameter per column. Insert and
 * update commands get parameters through AddParameterWithoutValue, so no values are set here,
 * while the INSERT…SELECT builder adds parameters with values at build time. Name quoting depends
 * on the connection: the IsPG check drives insert and update, and the IsMSAccess check drives
 * INSERT…SELECT.
 */
using GARTARO.DBHelpers.Externals;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Text;

namespace GARTARO.DBHelpers.Controllers
{
    public class CommandController
    {
        /// <summary>
        /// Maps a CLR column type to a DbType by exact type equality; only the eight listed types
        /// are accepted, so a column of, say, typeof(long), typeof(byte[]) or a Nullable&lt;T&gt;
        /// type throws Exception and aborts the whole insert or update build.
        /// </summary>
        private static DbType GetDbTypeByType(Type colType)
        {
            if (colType == typeof(Guid)) return DbType.Guid;
            if (colType == typeof(string)) return DbType.String;
            if (colType == typeof(DateTime)) return DbType.DateTime;
            if (colType == typeof(Boolean)) return DbType.Boolean;
            if (colType == typeof(Int16)) return DbType.Int16;
            if (colType == typeof(Int32)) return DbType.Int32;
            if (colType == typeof(Double)) return DbType.Double;
            if (colType == typeof(Decimal)) return DbType.Decimal;
            throw new Exception("Не удалось определить тип данных БД");
        }

        /// <summary>
        /// Prefixes GetIgnoreColumns uses when the caller passes null; a column named "_state" or
        /// "m_cache" would match.
        /// </summary>
        private static readonly IEnumerable<string> DefaultIgnoreStartWith 
            = new List<string>() { "_", "m_", "p_", "d_", "c_", "u_" };

        /// <summary>
        /// Returns true as soon as any prefix matches; a null prefix list means nothing is treated
        /// as ignored.
        /// </summary>
        private static bool ContainsIgnore(string colName, IEnumerable<string> ignoreNameStartWith)
        {
            if (ignoreNameStartWith == null) return false;
            foreach (string ignore in ignoreNameStartWith)
            {
                if (colName.StartsWith(ignore)) return true;
            }
            return false;
        }

        /// <summary>
        /// Selects, rather than removes, the columns whose names start with an ignore prefix; the
        /// result fits the ignoreColumns parameter of the DataTable overloads. A null column array
        /// gives an empty result, and an empty prefix list matches nothing.
        /// </summary>
        public static IEnumerable<DataColumn> GetIgnoreColumns(IEnumerable<string> ignoreNameStartWith = null, params DataColumn[] dataColumns)
        {
            if (dataColumns == null) return Enumerable.Empty<DataColumn>();
            if (ignoreNameStartWith == null) ignoreNameStartWith = DefaultIgnoreStartWith;
            var rezColList = new List<DataColumn>();
            foreach (var dataColumn in dataColumns)
            {
                if (dataColumn == null || String.IsNullOrEmpty(dataColumn.ColumnName)) continue;
                if (ContainsIgnore(dataColumn.ColumnName, ignoreNameStartWith)) rezColList.Add(dataColumn);
            }
            return rezColList;
        }

        public static IDbCommand GetInsertCommand(IDbConnection conn, string tableName, params DataColumn[] dataColumns)
        {
            IDbCommand cmd = conn.CreateCommand();
            // With no columns the command is returned with no CommandText.
            if (!dataColumns.Any()) return cmd;
            StringBuilder strFieldsCommand = new StringBuilder();
            StringBuilder strValuesCommand = new StringBuilder();
            bool isFirst = true;
            foreach (var column in dataColumns)
            {
                if (column == null || string.IsNullOrEmpty(column.ColumnName)) continue;
                // The separator is written before every kept column except the first, so skipped
                // null or unnamed columns leave no stray comma.
                if (isFirst) isFirst = false; else { strFieldsCommand.Append(", "); strValuesCommand.Append(", "); }

                // Names go in bare when IsPG reports the connection as such; otherwise they are
                // wrapped in square brackets.
                if (IDbConnectionExternal.IsPG(conn))
                {
                    strFieldsCommand.Append(column.ColumnName);
                }
                else
                {
                    strFieldsCommand.AppendFormat("[{0}]", column.ColumnName);
                }

                // The same "@Name" string goes into the VALUES list and names the parameter, so
                // the placeholder and the parameter always match.
                string paramName = string.Format("@{0}", column.ColumnName);
                strValuesCommand.AppendFormat(paramName);

                // добавляем параметр
                conn.AddParameterWithoutValue(cmd, paramName, GetDbTypeByType(column.DataType),
                    column.GetSizeForDB(), column.ColumnName);
            }
            // The table name is inserted exactly as given, without brackets on either path.
            cmd.CommandText = string.Format("INSERT INTO {0} ({1}) VALUES ({2})", tableName,
                strFieldsCommand.ToString(), strValuesCommand.ToString());
            return cmd;
        }

        /// <summary>
        /// Keeps every named column of the table except those whose names appear in ignoreColumns,
        /// then delegates using table.TableName as the target.
        /// </summary>
        public static IDbCommand GetInsertCommand(IDbConnection conn, DataTable table, params DataColumn[] ignoreColumns)
        {
            List<DataColumn> columns = new List<DataColumn>();
            foreach (DataColumn column in table.Columns)
            {
                if (column == null || string.IsNullOrEmpty(column.ColumnName)) continue;
                if (ignoreColumns.ContainsName(column.ColumnName)) continue;
                columns.Add(column);
            }
            return GetInsertCommand(conn, table.TableName, columns.ToArray());
        }

        public static IDbCommand GetUpdateCommand(IDbConnection conn, string tableName, DataColumn[] dataColumns = null, params DataColumn[] whereColumnArgs)
        {
            IDbCommand cmd = conn.CreateCommand();
            if (dataColumns == null)
            {
                return cmd;
            }

            StringBuilder strFieldsCommand = new StringBuilder();
            StringBuilder strWhereCommand = new StringBuilder();
            bool isFirst = true;
            foreach (DataColumn column in dataColumns)
            {
                if (column == null || String.IsNullOrEmpty(column.ColumnName)) continue;
                // A column object that is also a where column is left out of SET, so a key is only
                // compared, not assigned, and its parameter is not added twice.
                if ((whereColumnArgs != null) && (whereColumnArgs.Contains(column))) continue;
                if (isFirst) isFirst = false; else strFieldsCommand.Append(", ");
                string paramName = string.Format("@{0}", column.ColumnName);
                if (IDbConnectionExternal.IsPG(conn))
                {
                    strFieldsCommand.AppendFormat("{0}={1}", column.ColumnName, paramName);
                }
                else
                {
                    strFieldsCommand.AppendFormat("[{0}]={1}", column.ColumnName, paramName);
                }
                // добавляем параметр
                conn.AddParameterWithoutValue(cmd, paramName, GetDbTypeByType(column.DataType),
                    column.GetSizeForDB(), column.ColumnName);
            }
            // Where conditions are joined with AND, and each where column adds its own parameter
            // after the SET parameters.
            if ((whereColumnArgs != null) && (whereColumnArgs.Any()))
            {
                bool isFirstWhere = true;
                foreach (DataColumn column in whereColumnArgs)
                {
                    if (column == null || String.IsNullOrEmpty(column.ColumnName)) continue;
                    if (isFirstWhere) isFirstWhere = false; else strWhereCommand.Append(" AND ");
                    string paramName = string.Format("@{0}", column.ColumnName);

                    if (IDbConnectionExternal.IsPG(conn))
                    {
                        strWhereCommand.AppendFormat("{0}={1}", column.ColumnName, paramName);
                    }
                    else
                    {
                        strWhereCommand.AppendFormat("[{0}]={1}", column.ColumnName, paramName);
                    }

                    // добавляем параметр
                    conn.AddParameterWithoutValue(cmd, paramName, GetDbTypeByType(column.DataType),
                        column.GetSizeForDB(), column.ColumnName);
                }
            }
            // When no where column has a name, no WHERE clause is appended and the statement
            // applies to every row of the table.
            cmd.CommandText = string.Format("UPDATE {0} SET {1}", tableName, strFieldsCommand.ToString());
            if (strWhereCommand.Length > 0) 
                cmd.CommandText += string.Format(" WHERE {0}", strWhereCommand.ToString());
            return cmd;
        }

        /// <summary>
        /// Removes ignored and where columns by name before delegating, then passes the where
        /// columns on to form the WHERE clause.
        /// </summary>
        public static IDbCommand GetUpdateCommand(IDbConnection conn, DataTable table,
            DataColumn[] ignoreColumns = null, params DataColumn[] whereColumnArgs)
        {
            List<DataColumn> columns = new List<DataColumn>();
            foreach (DataColumn column in table.Columns)
            {
                if (column == null || string.IsNullOrEmpty(column.ColumnName)) continue; 
                if ((ignoreColumns != null) && (ignoreColumns.ContainsName(column.ColumnName))) continue;
                if ((whereColumnArgs != null) && (whereColumnArgs.ContainsName(column.ColumnName))) continue;
                columns.Add(column);
            }
            return GetUpdateCommand(conn, table.TableName, columns.ToArray(), whereColumnArgs);
        }

        /// <summary>
        /// Passes an empty ignore list, so every column that is not edited is copied.
        /// </summary>
        public static IDbCommand GetInsertFromSelectCommand(IDbConnection conn, 
            string tableName, DataColumn[] columns, Dictionary<string, object> editingColumnsParamsValues, 
            Dictionary<string, object> whereParams)
        {
            IEnumerable<String> ignoreColumns = new string[] { };
            return GetInsertFromSelectCommand(conn, tableName, columns, editingColumnsParamsValues, whereParams, ignoreColumns);
        }

        public static IDbCommand GetInsertFromSelectCommand(IDbConnection conn,
            string tableName, DataColumn[] columns, Dictionary<string, object> editingColumnsParamsValues,
            Dictionary<string, object> whereParams, IEnumerable<String> ignoreColumns)
        {
            // Square brackets around table and column names are used only for MS Access here; on
            // other connections names go in bare.
            var isMSAccess = DBCommandsHelper.IsMSAccess(conn);
            
            IDbCommand cmd = conn.CreateCommand();
            // Copied columns are those neither edited nor ignored. This is a deferred LINQ query,
            // evaluated again at each later use, so columns and both collections must stay
            // unchanged during the build.
            var selectedColumnsNames = columns
                .Select(c => (c.ColumnName))
                .Where(c => !editingColumnsParamsValues.Keys.Contains(c) && !ignoreColumns.Contains(c))
                .Select(c => isMSAccess ? "[" + c + "]" : c );
            var tablePossiblyWrappedName = isMSAccess ? "[" + tableName + "]" : tableName;

            var sbCommand = new StringBuilder();
            sbCommand.Append("INSERT INTO " + tablePossiblyWrappedName + " (" + string.Join(", ", selectedColumnsNames) + " ");
            // Edited column names follow the copied ones in the target list, in dictionary key
            // order, matching the order of the SELECT values below.
            if (editingColumnsParamsValues.Any())
            {
                // Decides whether the first edited name needs a leading comma, since there may be
                // no copied columns at all.
                bool isNotEmptyColumns = selectedColumnsNames.Any();
                foreach (string columnName in editingColumnsParamsValues.Keys)
                {
                    var columnWrappedName = isMSAccess ? "[" + columnName + "]" : columnName;

                    if (isNotEmptyColumns)
                    {
                        sbCommand.Append(", " + columnWrappedName);
                    }
                    else
                    {
                        sbCommand.Append(columnWrappedName);
                        isNotEmptyColumns = true;
                    }
                        
                }
            }
            sbCommand.Append(") ");
            sbCommand.AppendLine("SELECT " + string.Join(", ", selectedColumnsNames) + " ");
            if (editingColumnsParamsValues.Keys.Any())
            {
                bool isNotEmptyColumns = selectedColumnsNames.Any();
                foreach (string editingColumnName in editingColumnsParamsValues.Keys)
                {
                    // The "new_" prefix keeps an edited column's parameter distinct from a WHERE
                    // parameter on the same column, as with Id in the example above.
                    var prmName = "@new_" + editingColumnName;
                    // An edited key that is not in the column array throws ArgumentException, so
                    // the command is never returned half-built.
                    var tableColumn = columns.FirstOrDefault(c => c.ColumnName == editingColumnName);
                    if (tableColumn != null)
                    {
                        if (isNotEmptyColumns)
                        {
                            sbCommand.Append(", " + prmName + " ");
                        }
                        else
                        {
                            sbCommand.Append(prmName);
                            isNotEmptyColumns = true;
                        }

                        // The DbType comes from TypeConverter.GetDbTypeByType rather than this
                        // class's private mapper, and the value passes through DbValue before it
                        // is bound.
                        var colType = TypeConverter.GetDbTypeByType(tableColumn.DataType);
                        var value = editingColumnsParamsValues[editingColumnName];
                        DBCommandsHelper.AddParameterWithValue(cmd, prmName, colType, DBCommandsHelper.DbValue(value));
                    }
                    else 
                        throw new ArgumentException("Не найдена колонка " + editingColumnName + " в таблице " + tableName + ".");
                }
            }
            sbCommand.AppendLine("FROM " + tablePossiblyWrappedName + " ");
            // An empty whereParams adds no WHERE, so every row of the table is copied.
            if (whereParams.Any())
            {
                sbCommand.Append("WHERE ");
                StringBuilder sbWhere = new StringBuilder();
                foreach (string whereColumnName in whereParams.Keys)
                {
                    var tableColumn = columns.FirstOrDefault(c => c.ColumnName == whereColumnName);
                    // A WHERE key must exist in the column array, like an edited key, otherwise an
                    // ArgumentException is thrown.
                    if (tableColumn != null)
                    {
                        var prmName = "@" + whereColumnName;
                        // Conditions after the first are preceded by "AND "; each condition ends
                        // with a space, so the joined text stays separated.
                        if (sbWhere.Length > 0)
                            sbWhere.Append("AND ");
                        var columnWrappedName = (isMSAccess ? "[" + whereColumnName + "]" : whereColumnName);
                        sbWhere.Append(columnWrappedName + " = " + prmName + " ");
                        var colType = TypeConverter.GetDbTypeByType(tableColumn.DataType);
                        var value = whereParams[whereColumnName];
                        DBCommandsHelper.AddParameterWithValue(cmd, prmName, colType, DBCommandsHelper.DbValue(value));
                    }
                    else
                        throw new ArgumentException("Не найдена колонка " + whereColumnName + " в таблице " + tableName + ".");
                }
                sbCommand.Append(sbWhere.ToString());
            }

            cmd.CommandText = sbCommand.ToString();

            return cmd;
        }
    }
}
