using System.Data;
using System.Data.OleDb;
using System.Linq;
using DataAccess;
using GALRIRIX.SyncData;
using Persistence;

namespace Replica2
{
    /// <summary>
    /// A data table paired with its copy: in the replica the SYNC_ table that keeps the rows as they
    /// were when the replica was made, for the main database the replica's table of the same name.
    /// </summary>
    internal class TableGroup : TableSync
    {
        /// <summary>The copy the table is compared with.</summary>
        public TableSync Copy { get; protected set; }

        /// <summary>The changes found by GetChanges.</summary>
        public TableDiff Diff { get; private set; }

        public TableGroup(DatabaseBase db, string name)
            : this(db, name, db, "SYNC_" + name)
        {
        }

        public TableGroup(DatabaseBase db, string name, DatabaseBase copyDb, string copyName)
            : base(name, db)
        {
            this.Copy = new TableSync(copyName, copyDb);
        }

        /// <summary>Whether the copy exists and has the table's columns.</summary>
        public bool IsValid()
        {
            try
            {
                DataColumnCollection copy = this.Copy.Columns;
                return copy.Count == this.Columns.Count && this.Columns.Cast<DataColumn>()
                    .All(c => copy.Contains(c.ColumnName) && copy[c.ColumnName].DataType == c.DataType);
            }
            catch (OleDbException)
            {
                return false;
            }
        }

        /// <summary>Creates the SYNC_ copy with the table's columns and rows.</summary>
        public void CreatingReplica()
        {
            this.Copy.SaveColumnSync(this.ColumnsSync);
            DataTable copy = this.Copy.TableSource;
            foreach (DataRow row in this.TableSource.Rows)
                copy.Rows.Add(row.ItemArray);
            this.Copy.SaveChanges();
        }

        /// <summary>
        /// Compares the table with its copy by the table's key: rows only in the table were
        /// inserted, rows only in the copy deleted, rows in both with other values updated.
        /// </summary>
        public void GetChanges()
        {
            this.Copy.SetKeys(this.Keys);
            this.Diff = new TableDiff
            {
                Insert = this.GetNewRows<RowSyncInsert>(this.Copy),
                Delete = this.Copy.GetNewRows<RowSync>(this),
                Update = this.GetNewRows(this.Copy)
            };
        }
    }

    internal class TableDiff
    {
        public RowSyncInsert[] Insert { get; set; }
        public RowSync[] Delete { get; set; }
        public RowSyncUpdate[] Update { get; set; }
    }
}
