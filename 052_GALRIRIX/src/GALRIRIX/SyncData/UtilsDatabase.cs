/*
 * Reads the tables of an OLE DB database into ADO.NET DataSets and DataTables, builds SQL and
 * schema text for them, and computes MD5 hashes and display strings for values. GetTables asks the
 * provider's schema for table names. GetSchemaDS, GetDataDS and GetSchema walk those names and
 * load each table through the SELECT built by GetQuerySelectTable. Overloads that take a
 * connection string open and dispose their own connection. The GetTables and GetSchema overloads
 * that take a connection open it if it is closed and leave it open for the caller.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data;
using System.Linq.Expressions;
using System.Data.OleDb;

namespace GALRIRIX.SyncData
{
    /// <summary>Работа с DataSet</summary>
    public class UtilsDatabase
    {
        /// <summary>Выдает все таблицы, которые есть в базе</summary>
        /// <param name="connection_string">Строка подключения с базой</param>
        /// <returns>Массив имен таблиц</returns>
        public static string[] GetTables(String connection_string)
        {
            using (OleDbConnection sc = new OleDbConnection(connection_string))
                return GetTables(sc);
        }
        public static string[] GetTables(OleDbConnection connection)
        {
            // Opens only a closed connection and never closes it, so the caller keeps ownership of
            // the open connection.
            if (connection.State == ConnectionState.Closed) connection.Open();
            List<String> list = new List<string>();
            // The fourth restriction is the table type, so only entries typed "TABLE" are
            // returned, not views or system tables.
            DataTable tables = connection.GetSchema("Tables", new string[] { null, null, null, "TABLE" });
            // If the provider's result has no TABLE_NAME column, no names are added and an empty
            // array is returned.
            foreach (DataRow tr in tables.Rows)
                if (tables.Columns.Contains("TABLE_NAME"))
                    list.Add(tr["TABLE_NAME"].ToString());
            return list.ToArray();
        }
        /// <summary>Выдает Схему по всем таблицам указанной базы</summary>
        public static DataSet GetSchemaDS(OleDbConnection connection)
        {
            DataSet ds = new DataSet();
            string[] tables = GetTables(connection);
            foreach (string t in tables)
            {
                OleDbDataAdapter da = new OleDbDataAdapter(GetQuerySelectTable(t), connection);
                // FillSchema with SchemaType.Source adds the columns and keys to a DataTable named
                // after the source table, without loading any rows.
                da.FillSchema(ds, SchemaType.Source, t);
            }
            return ds;
        }
        /// <summary>Выдает Данные по всем таблицам указанной базы</summary>
        public static DataSet GetDataDS(OleDbConnection connection)
        {
            DataSet ds = new DataSet();
            string[] tables = GetTables(connection);
            foreach (string t in tables)
            {
                OleDbDataAdapter da = new OleDbDataAdapter(GetQuerySelectTable(t), connection);
                // Fill first loads the rows into a table named t. FillSchema then adds the source
                // constraints, such as the primary key, to that same table.
                da.Fill(ds, t);
                da.FillSchema(ds, SchemaType.Source, t);
            }
            return ds;
        }
        /// <summary>Выдает DataTable указанной таблицы с данными</summary>
        public static DataTable GetDataTable(String connection_string, string table_name)
        {
            using (OleDbConnection sc = new OleDbConnection(connection_string))
                return GetDataTable(sc, table_name);
        }
        /// <summary>Выдает DataTable указанной таблицы с данными</summary>
        public static DataTable GetDataTable(OleDbConnection connection, string table_name)
        {
            DataTable dt = new DataTable(table_name);
            OleDbDataAdapter da = new OleDbDataAdapter(GetQuerySelectTable(table_name), connection);
            // Fill opens a closed connection itself and closes it afterwards, so this overload
            // also works with an unopened connection.
            da.Fill(dt);
            da.FillSchema(dt, SchemaType.Source);
            return dt;
        }
        /// <summary>Выдает текстовое описание схемы указанной базы (таблицы и их столбцы)</summary>
        /// <param name="connection_string">Строка подключения с базой</param>
        public static string GetSchema(String connection_string)
        {
            using (OleDbConnection sc = new OleDbConnection(connection_string))
                return GetSchema(sc);
        }
        public static string GetSchema(OleDbConnection connection)
        {
            if (connection.State == ConnectionState.Closed) connection.Open();
            StringBuilder sb = new StringBuilder();
            DataSet ds = GetSchemaDS(connection);
            // Tables and columns are sorted by name so the text is stable, with one "Table:" line,
            // its indented "Column:" lines, then a blank line.
            foreach (DataTable dt in ds.Tables.Cast<DataTable>().OrderBy(c => c.TableName))
            {
                sb.AppendFormat("Table: {0}\r\n", dt.TableName);
                foreach (DataColumn dc in dt.Columns.Cast<DataColumn>().OrderBy(c => c.ColumnName))
                    sb.AppendFormat("  Column: {0}\r\n", dc.ColumnName);
                sb.AppendLine();
            }
            return sb.ToString();
        }

        /// <summary>Выдает выражение TSQL для подключения указанной таблицы</summary>
        public static string GetQuerySelectTable(string name_table)
        {
            // The name goes in brackets with "]" doubled, so "a]b" gives "SELECT * FROM [a]]b]". A
            // null name becomes empty brackets.
            return string.Format("SELECT * FROM [{0}]", (name_table ?? string.Empty).Replace("]", "]]"));
        }
        /// <summary>Выдает выражение TSQL для создания указанной таблицы</summary>
        public static string GetQueryCreateTable(string name_table)
        {
            // Quotes the name like GetQuerySelectTable and returns only the statement head,
            // without a column list.
            return string.Format("CREATE TABLE [{0}]", (name_table ?? string.Empty).Replace("]", "]]")); 
        }

        /// <summary>Выдает MD5-хэш по тексту</summary>
        /// <returns>32 hex символа</returns>
        public static string Hash(string text)
        {
            return Hash(System.Text.Encoding.UTF8.GetBytes(text));
        }
        /// <summary>Выдает MD5-хэш по байтам</summary>
        /// <returns>32 hex символа</returns>
        public static string Hash(byte[] bytes)
        {
            byte[] hash = md5.ComputeHash(bytes);
            // BitConverter gives "AB-01-..." for the 16 hash bytes, and removing the dashes leaves
            // 32 uppercase hex characters.
            return System.BitConverter.ToString(hash).Replace("-", string.Empty);
        }
        /// <summary>
        /// A single MD5 instance is shared by both Hash overloads.
        /// </summary>
        private static System.Security.Cryptography.MD5 md5 = new System.Security.Cryptography.MD5CryptoServiceProvider();


        /// <summary>Формирует строку с отображением знаение value с учетом формата</summary>
        public static string FormatObject(object value, string format)
        {
            // Null and DBNull are both shown as "-".
            if (value == null || value is DBNull) return "-";
            if (string.IsNullOrEmpty(format)) return value.ToString();
            // This first call only builds the text "0:" plus the format, for example "0:N2". The
            // next line wraps it as "{0:N2}", so 3.5 is shown as "3.50" in the current culture.
            var s = String.Format("0:{1}", value, format);
            return String.Format("{" + s + "}", value);
        }
    }
}
