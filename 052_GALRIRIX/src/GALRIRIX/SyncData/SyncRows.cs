using System.Collections.Generic;
using System.Data;
using System.Linq;
using DataAccess;

namespace GALRIRIX.SyncData
{
    /// <summary>
    /// A row of a synchronised table: a deletion (the row as it was when the replica was made) when
    /// used as it is, an insertion or an update in the derived classes.
    /// </summary>
    public class RowSync
    {
        public DataRow Row { get; set; }
    }

    /// <summary>A row added in the replica.</summary>
    public class RowSyncInsert : RowSync
    {
    }

    /// <summary>A row changed in the replica: Row holds the new values, RowOld those of the copy.</summary>
    public class RowSyncUpdate : RowSync
    {
        public DataRow RowOld { get; set; }

        public List<FieldChange> ChangeFields { get; set; }

        /// <summary>
        /// The columns whose values differ between the two rows, or null when none does.
        /// </summary>
        public static RowSyncUpdate GetDiff(DataRow rowOld, DataRow rowNew, ColumnSync[] columns)
        {
            List<FieldChange> changes = new List<FieldChange>();
            foreach (ColumnSync column in columns)
            {
                if (!rowOld.Table.Columns.Contains(column.Name) || !rowNew.Table.Columns.Contains(column.Name))
                    continue;
                object oldValue = rowOld[column.Name];
                object newValue = rowNew[column.Name];
                if (!SameValue(oldValue, newValue))
                    changes.Add(new FieldChange(column, oldValue, newValue));
            }
            if (changes.Count == 0)
                return null;
            return new RowSyncUpdate { Row = rowNew, RowOld = rowOld, ChangeFields = changes };
        }

        private static bool SameValue(object a, object b)
        {
            if (a is byte[] && b is byte[])
                return ((byte[])a).SequenceEqual((byte[])b);
            return object.Equals(a, b);
        }
    }

    /// <summary>One changed column of an updated row.</summary>
    public class FieldChange
    {
        public FieldChange(ColumnSync column, object oldValue, object newValue)
        {
            ChangeColumn = column;
            OldValue = oldValue;
            NewValue = newValue;
        }

        public ColumnSync ChangeColumn { get; private set; }
        public object OldValue { get; private set; }
        public object NewValue { get; private set; }
    }

    /// <summary>A column's value, as used for keys and links.</summary>
    public class FieldValue
    {
        public FieldValue(string field, object value)
        {
            Field = field;
            Value = value;
        }

        public string Field { get; private set; }
        public object Value { get; private set; }
    }

    /// <summary>A synchronised table: its name and the key columns of its rows.</summary>
    public class TableSimple
    {
        public TableSimple(string tableName, string[] keys)
        {
            TableName = tableName;
            Keys = keys;
        }

        public string TableName { get; private set; }
        public string[] Keys { get; private set; }
    }

    /// <summary>
    /// A reference from a change's row to a row of another table: the row's columns KeysParent
    /// hold the values KeysChild of that table's key columns.
    /// </summary>
    public class LinkObject
    {
        public LinkObject(TableSimple table, string[] keysParent, FieldValue[] keysChild)
        {
            Table = table;
            KeysParent = keysParent;
            KeysChild = keysChild;
        }

        public TableSimple Table { get; private set; }
        public string[] KeysParent { get; private set; }
        public FieldValue[] KeysChild { get; private set; }
    }

    /// <summary>A column of a synchronised table, with the Access SQL type that creates its copy.</summary>
    public class ColumnSync
    {
        public ColumnSync(DataColumn column)
        {
            Name = column.ColumnName;
            Type = new ColumnSyncType(SqlType(column));
        }

        public string Name { get; private set; }
        public ColumnSyncType Type { get; private set; }

        private static string SqlType(DataColumn column)
        {
            switch (System.Type.GetTypeCode(column.DataType))
            {
                case System.TypeCode.String:
                    return column.MaxLength > 0 && column.MaxLength <= 255 ? "TEXT(" + column.MaxLength + ")" : "MEMO";
                case System.TypeCode.Int32: return "INTEGER";
                case System.TypeCode.Int16: return "SMALLINT";
                case System.TypeCode.Byte: return "BYTE";
                case System.TypeCode.Boolean: return "BIT";
                case System.TypeCode.DateTime: return "DATETIME";
                case System.TypeCode.Decimal: return "CURRENCY";
                case System.TypeCode.Double: return "DOUBLE";
                case System.TypeCode.Single: return "REAL";
            }
            if (column.DataType == typeof(System.Guid)) return "GUID";
            if (column.DataType == typeof(byte[])) return "LONGBINARY";
            return "MEMO";
        }
    }

    public class ColumnSyncType
    {
        public ColumnSyncType(string title) { Title = title; }

        public string Title { get; private set; }
    }

    /// <summary>
    /// One change found in the replica, to be applied to the main database unless a conflict
    /// cancels it (IsCommit).
    /// </summary>
    public class ObjectSync
    {
        public ObjectSync(TableSimple table, RowSync row)
        {
            Table = table;
            Row = row;
            IsCommit = true;
            Links = new List<LinkObject>();
            Conflicts = new List<Conflict>();
        }

        public TableSimple Table { get; private set; }
        public RowSync Row { get; private set; }
        public bool IsCommit { get; set; }
        public string Title { get; set; }
        /// <summary>The rows of other tables this row refers to.</summary>
        public List<LinkObject> Links { get; private set; }
        public List<Conflict> Conflicts { get; private set; }

        public bool IsInsert { get { return Row is RowSyncInsert; } }
        public bool IsUpdate { get { return Row is RowSyncUpdate; } }
        public bool IsDelete { get { return !IsInsert && !IsUpdate; } }

        public FieldValue[] Keys
        {
            get { return TableSync.GetFieldValues(Row.Row, Table.Keys); }
        }

        public bool EqualByKeys(FieldValue[] keys)
        {
            return keys.All(k => object.Equals(k.Value, Row.Row[k.Field]));
        }

        /// <summary>Whether this change's row refers to the row of the other change.</summary>
        public bool IsLinked(ObjectSync other)
        {
            return Links.Any(l => l.Table.TableName == other.Table.TableName && other.EqualByKeys(l.KeysChild));
        }

        /// <summary>Points the references to the given row's table at that row (a row of the main database).</summary>
        public void ChangeLinked(DataRow row)
        {
            foreach (LinkObject link in Links.Where(l => l.Table.TableName == row.Table.TableName))
            {
                for (int i = 0; i < link.KeysParent.Length; i++)
                {
                    object value = row[link.KeysChild[i].Field];
                    Row.Row[link.KeysParent[i]] = value;
                    link.KeysChild[i] = new FieldValue(link.KeysChild[i].Field, value);
                }
            }
        }
    }
}
