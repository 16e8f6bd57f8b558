// Stand-in for Xceed.Grid (Xceed Grid for WinForms, commercial): the lists of columns, rows, cells and groups.
using System;
using System.Collections;
using System.Linq;
using Xceed.Utils.Collections;

namespace Xceed.Grid.Collections
{
    /// <summary>Base of the grid's lists: the grid changes them through these members.</summary>
    public abstract class GridList : ListBase
    {
        internal void AddItem(object item) => InnerList.Add(item);
        internal void InsertItem(int index, object item) => InnerList.Insert(index, item);
        internal void RemoveItem(object item) => InnerList.Remove(item);
        internal void RemoveItemAt(int index) => InnerList.RemoveAt(index);
        internal void ClearItems() => InnerList.Clear();
    }

    /// <summary>The columns of a grid; a column can be found by its field name.</summary>
    public class ColumnList : GridList
    {
        private readonly DetailGrid grid;

        internal ColumnList(DetailGrid grid) { this.grid = grid; }

        public Column this[int index] => (Column)InnerList[index];

        /// <summary>The column of a field name, or null.</summary>
        public Column this[string fieldName]
        {
            get
            {
                int index = IndexOf(fieldName);
                return index < 0 ? null : (Column)InnerList[index];
            }
        }

        public int IndexOf(string fieldName)
        {
            for (int i = 0; i < InnerList.Count; i++)
                if (((Column)InnerList[i]).FieldName == fieldName) return i;
            for (int i = 0; i < InnerList.Count; i++)
                if (string.Equals(((Column)InnerList[i]).FieldName, fieldName, StringComparison.OrdinalIgnoreCase)) return i;
            return -1;
        }

        public void Add(Column column)
        {
            if (column == null || InnerList.Contains(column)) return;
            InnerList.Add(column);
            grid.ColumnAdded(column);
        }

        public void Insert(int index, Column column)
        {
            if (column == null || InnerList.Contains(column)) return;
            InnerList.Insert(index, column);
            grid.ColumnAdded(column);
        }

        public void Remove(Column column)
        {
            if (!InnerList.Contains(column)) return;
            InnerList.Remove(column);
            grid.ColumnRemoved(column);
        }

        public void Clear()
        {
            foreach (Column column in InnerList.Cast<Column>().ToList()) Remove(column);
        }
    }

    /// <summary>Header or footer rows of a grid or a group.</summary>
    public class RowList : GridList
    {
        private readonly GroupBase owner;

        internal RowList(GroupBase owner) { this.owner = owner; }

        public Row this[int index] => (Row)InnerList[index];

        public virtual void Add(Row row)
        {
            if (row == null) return;
            InnerList.Add(row);
            Attach(row);
        }

        public virtual void Insert(int index, Row row)
        {
            InnerList.Insert(index, row);
            Attach(row);
        }

        public virtual void Remove(Row row)
        {
            InnerList.Remove(row);
            owner.GridControl?.InvalidateLayout();
        }

        public virtual void Clear()
        {
            InnerList.Clear();
            owner.GridControl?.InvalidateLayout();
        }

        private void Attach(Row row)
        {
            row.Attach(owner.ownerGrid, owner);
            owner.GridControl?.InvalidateLayout();
        }
    }

    /// <summary>Data rows in the order they were added.</summary>
    public class ReadOnlyDataRowList : GridList
    {
        internal ReadOnlyDataRowList() { }

        public DataRow this[int index] => (DataRow)InnerList[index];
    }

    /// <summary>The data rows of a grid.</summary>
    public class DataRowList : ReadOnlyDataRowList
    {
        private readonly DetailGrid grid;

        internal DataRowList(DetailGrid grid) { this.grid = grid; }

        /// <summary>Adds a new row made from the data row template; set its cells between BeginEdit and EndEdit.</summary>
        public DataRow AddNew()
        {
            DataRow row = grid.NewDataRow();
            row.BeginEdit();
            grid.AddNewRow(row);
            grid.RowsChanged();
            return row;
        }

        public void Remove(DataRow row) => grid.RemoveDataRow(row);

        public void Clear()
        {
            foreach (DataRow row in InnerList.Cast<DataRow>().ToList()) grid.RemoveDataRow(row);
        }
    }

    /// <summary>Groups made by the grid.</summary>
    public class ReadOnlyGroupList : GridList
    {
        internal ReadOnlyGroupList() { }

        public Group this[int index] => (Group)InnerList[index];
    }

    /// <summary>The group templates of a grid: the fields the rows are grouped by, outermost first.</summary>
    public class GroupList : GridList
    {
        private readonly DetailGrid grid;

        internal GroupList(DetailGrid grid) { this.grid = grid; }

        public Group this[int index] => (Group)InnerList[index];

        public void Add(Group group)
        {
            InnerList.Add(group);
            grid.RowsChanged();
        }

        public void Insert(int index, Group group)
        {
            InnerList.Insert(index, group);
            grid.RowsChanged();
        }

        public void Remove(Group group)
        {
            InnerList.Remove(group);
            grid.RowsChanged();
        }

        public void Clear()
        {
            InnerList.Clear();
            grid.RowsChanged();
        }
    }

    /// <summary>The columns the rows are sorted by, first key first.</summary>
    public class SortedColumnList : GridList
    {
        private readonly DetailGrid grid;

        internal SortedColumnList(DetailGrid grid) { this.grid = grid; }

        public Column this[int index] => (Column)InnerList[index];

        public void Add(Column column) => Add(column, SortDirection.Ascending);

        /// <summary>Sorts also by the column of a field name.</summary>
        public void Add(string fieldName, bool ascending)
        {
            Column column = grid.Columns[fieldName];
            if (column != null) Add(column, ascending ? SortDirection.Ascending : SortDirection.Descending);
        }

        public void AddRange(Column[] columns)
        {
            foreach (Column column in columns) Add(column);
        }

        public void Add(Column column, SortDirection direction)
        {
            if (!InnerList.Contains(column)) InnerList.Add(column);
            column.SetSortDirectionSilently(direction == SortDirection.None ? SortDirection.Ascending : direction);
            grid.RowsChanged();
        }

        public void Remove(Column column)
        {
            InnerList.Remove(column);
            column.SetSortDirectionSilently(SortDirection.None);
            grid.RowsChanged();
        }

        /// <summary>Unsorts every column.</summary>
        public void Clear()
        {
            foreach (Column column in InnerList) column.SetSortDirectionSilently(SortDirection.None);
            InnerList.Clear();
            grid.RowsChanged();
        }
    }

    /// <summary>The cells of a row; a cell can be found by column or by field name.</summary>
    public class CellList : GridList
    {
        internal CellList() { }

        public Cell this[int index] => (Cell)InnerList[index];

        public Cell this[string fieldName]
        {
            get
            {
                Cell found = null;
                foreach (Cell cell in InnerList)
                {
                    string name = cell.ParentColumn?.FieldName;
                    if (name == fieldName) return cell;
                    if (found == null && string.Equals(name, fieldName, StringComparison.OrdinalIgnoreCase)) found = cell;
                }
                return found;
            }
        }

        public Cell this[Column column] => Find(column);

        /// <summary>Adds a cell made by code to a row; Cell.Initialize ties it to its column.</summary>
        public void Add(Cell cell)
        {
            if (cell != null && !InnerList.Contains(cell)) InnerList.Add(cell);
        }

        internal Cell Find(Column column)
        {
            foreach (Cell cell in InnerList)
                if (cell.ParentColumn == column) return cell;
            return null;
        }
    }

    /// <summary>Detail grids of a data row, or detail grid templates.</summary>
    public class DetailGridList : GridList
    {
        internal DetailGridList() { }

        public DetailGrid this[int index] => (DetailGrid)InnerList[index];

        public void Add(DetailGrid grid) => InnerList.Add(grid);

        public void Remove(DetailGrid grid) => InnerList.Remove(grid);

        public void Clear() => InnerList.Clear();
    }

    /// <summary>Row styles; data rows take them in turn.</summary>
    public class VisualGridElementStyleList : GridList
    {
        internal VisualGridElementStyleList() { }

        public VisualGridElementStyle this[int index] => (VisualGridElementStyle)InnerList[index];

        public void Add(VisualGridElementStyle style) => InnerList.Add(style);

        public void Clear() => InnerList.Clear();
    }

    /// <summary>The selected rows of a grid control.</summary>
    public class SelectedRowList : RowList
    {
        private readonly GridControl grid;

        internal SelectedRowList(GridControl grid) : base(null) { this.grid = grid; }

        public override void Insert(int index, Row row) => Add(row);

        public override void Add(Row row)
        {
            if (row == null || !row.CanBeSelected || InnerList.Contains(row)) return;
            if (grid.SelectionMode == System.Windows.Forms.SelectionMode.One) InnerList.Clear();
            if (grid.SelectionMode == System.Windows.Forms.SelectionMode.None) return;
            InnerList.Add(row);
            grid.SelectionChanged();
        }

        public override void Remove(Row row)
        {
            if (!InnerList.Contains(row)) return;
            InnerList.Remove(row);
            grid.SelectionChanged();
        }

        public override void Clear()
        {
            if (InnerList.Count == 0) return;
            InnerList.Clear();
            grid.SelectionChanged();
        }
    }
}

namespace Xceed.Grid
{
    /// <summary>The cells of a row (the type the row's Cells has).</summary>
    public class CellCollection : Collections.CellList
    {
        internal CellCollection() { }
    }

    /// <summary>The data rows of a grid (the type the grid's DataRows has).</summary>
    public class DataRowCollection : Collections.DataRowList
    {
        internal DataRowCollection(DetailGrid grid) : base(grid) { }
    }
}
