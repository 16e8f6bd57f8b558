// Stand-in for Xceed.Grid (Xceed Grid for WinForms, commercial): groups and the grid model (columns,
// rows, binding, sorting, grouping, detail grids).
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using Xceed.Grid.Collections;

namespace Xceed.Grid
{
    /// <summary>A set of rows shown together: a group, or a whole grid.</summary>
    public abstract class GroupBase : VisualGridElement
    {
        internal readonly List<DataRow> rows = new List<DataRow>();
        internal readonly ReadOnlyGroupList groups = new ReadOnlyGroupList();
        internal GroupBase parentGroup;
        internal DetailGrid ownerGrid;
        private bool collapsed;

        protected GroupBase()
        {
            HeaderRows = new RowList(this);
            FooterRows = new RowList(this);
        }

        public RowList HeaderRows { get; }

        public RowList FooterRows { get; }

        /// <summary>The groups inside this one.</summary>
        public virtual ReadOnlyGroupList Groups
        {
            get
            {
                ownerGrid?.EnsureStructure();
                return groups;
            }
        }

        public GroupBase ParentGroup => parentGroup;

        public virtual DetailGrid ParentGrid => ownerGrid;

        public override GridControl GridControl => ownerGrid?.GridControl;

        public virtual string Title { get; set; } = string.Empty;

        public virtual bool Collapsed
        {
            get => collapsed;
            set
            {
                if (collapsed == value) return;
                collapsed = value;
                GridControl?.InvalidateLayout();
                CollapsedChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        public event EventHandler CollapsedChanged;

        public void Expand() => Collapsed = false;

        public void Collapse() => Collapsed = true;

        public GroupMargin SideMargin { get; set; } = new GroupMargin();

        /// <summary>The data rows of this group in the order they are shown.</summary>
        public ReadOnlyDataRowList GetSortedDataRows(bool recursive)
        {
            ownerGrid?.EnsureStructure();
            var list = new ReadOnlyDataRowList();
            Collect(list, recursive);
            return list;
        }

        internal void Collect(ReadOnlyDataRowList list, bool recursive)
        {
            if (groups.Count > 0)
            {
                if (!recursive) return;
                foreach (Group group in groups) group.Collect(list, true);
            }
            else
            {
                foreach (DataRow row in rows) list.AddItem(row);
            }
        }

        public override void BringIntoView()
        {
            if (HeaderRows.Count > 0) HeaderRows[0].BringIntoView();
        }
    }

    /// <summary>
    /// A group of rows that share the value of the GroupBy field. The groups the callers add to
    /// GroupTemplates are templates; the grid makes one group from them for each value.
    /// </summary>
    public class Group : GroupBase
    {
        private string title;
        internal object key;

        public Group() { }

        public Group(GroupMargin sideMargin)
        {
            if (sideMargin != null) SideMargin = sideMargin;
        }

        protected Group(Group template)
        {
            GroupBy = template.GroupBy;
            GroupByRowTitle = template.GroupByRowTitle;
            Collapsed = template.Collapsed;
            SideMargin = template.SideMargin.Clone();
            Tag = template.Tag;
            foreach (Row row in template.HeaderRows) HeaderRows.Add(row.Instantiate());
            foreach (Row row in template.FooterRows) FooterRows.Add(row.Instantiate());
            if (HeaderRows.Count == 0) HeaderRows.Add(new GroupManagerRow());
        }

        /// <summary>Name of the field whose value the rows are grouped by.</summary>
        public string GroupBy { get; set; }

        /// <summary>Title of the group's column in the group-by row and the group headers.</summary>
        public string GroupByRowTitle { get; set; }

        public object Key => key;

        /// <summary>The key as text, unless set.</summary>
        public override string Title
        {
            get => title ?? (key == null || key is DBNull ? string.Empty : Convert.ToString(key));
            set => title = value;
        }

        public int Level
        {
            get
            {
                int level = 0;
                for (GroupBase g = parentGroup; g is Group; g = g.parentGroup) level++;
                return level;
            }
        }

        protected virtual Group CreateInstance()
        {
            var copy = GetType().GetConstructor(System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic,
                null, new[] { GetType() }, null);
            if (copy != null) return (Group)copy.Invoke(new object[] { this });
            return new Group(this);
        }

        internal Group Instantiate() => CreateInstance();
    }

    /// <summary>
    /// The model of a grid: columns, data rows, header and footer rows, grouping, sorting and
    /// binding. The grid control shows one, and each data row can hold more under it.
    /// </summary>
    public class DetailGrid : GroupBase
    {
        internal GridControl gridControl;
        internal readonly List<Column> displayOrder = new List<Column>();
        private DataRow dataRowTemplate;
        private object dataSource;
        private string dataMember = string.Empty;
        private IBindingList boundList;
        private PropertyDescriptorCollection properties;
        private bool structureDirty = true;
        private bool rebuilding;

        public DetailGrid()
        {
            ownerGrid = this;
            Columns = new ColumnList(this);
            DataRows = new DataRowCollection(this);
            GroupTemplates = new GroupList(this);
            SortedColumns = new SortedColumnList(this);
            DetailGridTemplates = new DetailGridList();
            DataRowTemplateStyles = new VisualGridElementStyleList();
            DataRowTemplate = new DataRow();
        }

        public override GridControl GridControl => gridControl;

        public override DetailGrid ParentGrid => ParentDataRow?.ParentGrid ?? this;

        public ColumnList Columns { get; }

        public DataRowCollection DataRows { get; }

        public GroupList GroupTemplates { get; }

        public SortedColumnList SortedColumns { get; }

        public DetailGridList DetailGridTemplates { get; }

        public VisualGridElementStyleList DataRowTemplateStyles { get; }

        /// <summary>The data row this detail grid is shown under, or null for the grid control's own.</summary>
        public DataRow ParentDataRow { get; internal set; }

        public bool ReadOnly { get; set; }

        public System.Drawing.Color SelectionBackColor { get; set; } = System.Drawing.SystemColors.Highlight;

        public System.Drawing.Color SelectionForeColor { get; set; } = System.Drawing.SystemColors.HighlightText;

        /// <summary>Space above and below the rows of a detail grid.</summary>
        public GroupMargin TopMargin { get; set; } = new GroupMargin { Width = 0 };

        public GroupMargin BottomMargin { get; set; } = new GroupMargin { Width = 0 };

        /// <summary>Lays the rows out again and redraws them.</summary>
        public void UpdateRectangles() => gridControl?.InvalidateLayout();

        /// <summary>The row every data row is made from; set its cells' handlers before binding.</summary>
        public DataRow DataRowTemplate
        {
            get => dataRowTemplate;
            set
            {
                dataRowTemplate = value ?? new DataRow();
                dataRowTemplate.Attach(this, this);
            }
        }

        public object DataSource
        {
            get => dataSource;
            set
            {
                dataSource = value;
                Bind();
            }
        }

        public string DataMember
        {
            get => dataMember;
            set
            {
                dataMember = value ?? string.Empty;
                if (dataSource != null) Bind();
            }
        }

        // ---- binding ----

        internal PropertyDescriptor FindProperty(string name)
        {
            if (properties == null || name == null) return null;
            return properties.Find(name, false) ?? properties.Find(name, true);
        }

        private static object KeyOf(object item) => item is DataRowView view ? view.Row : item;

        /// <summary>
        /// Makes a column for each field of the source the grid has no column for, and a data row
        /// for each item; rows of items already shown are kept.
        /// </summary>
        internal void Bind()
        {
            if (boundList != null) boundList.ListChanged -= OnListChanged;
            boundList = null;
            properties = null;
            IList list = ResolveList(dataSource, dataMember);
            properties = ItemProperties(list);
            if (properties != null)
            {
                foreach (PropertyDescriptor property in properties)
                {
                    if (typeof(IList).IsAssignableFrom(property.PropertyType) && property.PropertyType != typeof(byte[])) continue;
                    Column column = Columns[property.Name];
                    if (column == null)
                    {
                        column = new DataBoundColumn(property.Name, property.PropertyType);
                        if (!string.IsNullOrEmpty(property.DisplayName) && property.DisplayName != property.Name) column.Title = property.DisplayName;
                        Columns.Add(column);
                    }
                    else if (column.DataType == null || column.DataType == typeof(object))
                    {
                        column.DataType = property.PropertyType;
                    }
                }
            }
            LoadRows(list);
            boundList = list as IBindingList;
            if (boundList != null) boundList.ListChanged += OnListChanged;
        }

        /// <summary>The list a data source stands for: a table's view, a data set's table, or the source itself.</summary>
        private static IList ResolveList(object source, string member)
        {
            if (source == null) return null;
            object list = source;
            if (!string.IsNullOrEmpty(member))
            {
                if (source is DataSet set && set.Tables.Contains(member)) return set.Tables[member].DefaultView;
                PropertyDescriptor property = TypeDescriptor.GetProperties(source)[member];
                if (property != null) list = property.GetValue(source);
            }
            else if (source is DataSet set && set.Tables.Count > 0)
            {
                return set.Tables[0].DefaultView;
            }
            if (list is IListSource listSource) list = listSource.GetList();
            if (list is IList result) return result;
            if (list is IEnumerable items) return new ArrayList(items.Cast<object>().ToList());
            return list == null ? null : new ArrayList { list };
        }

        /// <summary>The fields of the list's items: a typed list's, the item type's, or the first item's.</summary>
        private static PropertyDescriptorCollection ItemProperties(IList list)
        {
            if (list == null) return null;
            if (list is ITypedList typed) return typed.GetItemProperties(null);
            foreach (System.Reflection.PropertyInfo indexer in list.GetType().GetProperties())
            {
                System.Reflection.ParameterInfo[] parameters = indexer.GetIndexParameters();
                if (indexer.Name == "Item" && parameters.Length == 1 && parameters[0].ParameterType == typeof(int) && indexer.PropertyType != typeof(object))
                    return TypeDescriptor.GetProperties(indexer.PropertyType);
            }
            return list.Count > 0 && list[0] != null ? TypeDescriptor.GetProperties(list[0]) : null;
        }

        private void LoadRows(IList list)
        {
            var old = new Dictionary<object, DataRow>();
            foreach (DataRow row in DataRows)
                if (row.SourceItem != null && !old.ContainsKey(KeyOf(row.SourceItem))) old[KeyOf(row.SourceItem)] = row;
            DataRows.ClearItems();
            if (list != null)
            {
                foreach (object item in list)
                {
                    if (old.TryGetValue(KeyOf(item), out DataRow row))
                    {
                        row.SourceItem = item;
                        DataRows.AddItem(row);
                        continue;
                    }
                    row = NewDataRow();
                    row.SourceItem = item;
                    AddNewRow(row);
                }
            }
            gridControl?.RowsRemoved(old.Values.Where(r => !DataRows.Contains(r)));
            RowsChanged();
        }

        private void OnListChanged(object sender, ListChangedEventArgs e)
        {
            if (e.ListChangedType == ListChangedType.ItemChanged)
            {
                gridControl?.Invalidate();
                if (SortedColumns.Count > 0 || GroupTemplates.Count > 0) RowsChanged();
                return;
            }
            if (e.ListChangedType == ListChangedType.PropertyDescriptorAdded ||
                e.ListChangedType == ListChangedType.PropertyDescriptorDeleted ||
                e.ListChangedType == ListChangedType.PropertyDescriptorChanged)
            {
                Bind();
                return;
            }
            LoadRows(boundList);
        }

        internal DataRow NewDataRow()
        {
            var row = (DataRow)DataRowTemplate.Instantiate();
            row.Attach(this, this);
            if (DataRowTemplateStyles.Count > 0)
                row.ApplyStyle(DataRowTemplateStyles[DataRows.Count % DataRowTemplateStyles.Count]);
            return row;
        }

        /// <summary>Adds a made row and raises AddingDataRow; a cancelled row is taken out again.</summary>
        internal bool AddNewRow(DataRow row)
        {
            DataRows.AddItem(row);
            if (gridControl != null && !gridControl.RaiseAddingDataRow(row))
            {
                DataRows.RemoveItem(row);
                return false;
            }
            if (DetailGridTemplates.Count > 0) CreateDetailGrids(row);
            return true;
        }

        internal void RemoveDataRow(DataRow row)
        {
            if (!DataRows.Contains(row)) return;
            if (row.SourceItem != null && boundList != null)
            {
                if (row.SourceItem is DataRowView view) view.Delete();
                else if (!boundList.IsFixedSize && !boundList.IsReadOnly) boundList.Remove(row.SourceItem);
                if (DataRows.Contains(row)) DataRows.RemoveItem(row);
            }
            else
            {
                DataRows.RemoveItem(row);
            }
            gridControl?.RowsRemoved(new[] { row });
            RowsChanged();
        }

        // ---- columns ----

        internal void ColumnAdded(Column column)
        {
            column.parentGrid = this;
            if (!displayOrder.Contains(column)) displayOrder.Add(column);
            RowsChanged();
        }

        internal void ColumnRemoved(Column column)
        {
            displayOrder.Remove(column);
            if (SortedColumns.Contains(column)) SortedColumns.Remove(column);
            column.parentGrid = null;
            RowsChanged();
        }

        internal IEnumerable<Column> VisibleColumns => displayOrder.Where(c => c.Visible);

        internal int GetVisibleIndex(Column column)
        {
            int index = 0;
            foreach (Column c in displayOrder)
            {
                if (c == column) return column.Visible ? index : displayOrder.IndexOf(column);
                if (c.Visible) index++;
            }
            return -1;
        }

        internal void SetVisibleIndex(Column column, int index)
        {
            if (!displayOrder.Remove(column)) return;
            index = Math.Max(0, Math.Min(index, displayOrder.Count));
            displayOrder.Insert(index, column);
            gridControl?.InvalidateLayout();
            foreach (Column c in displayOrder) c.RaiseVisibleIndexChanged();
        }

        // ---- sorting and grouping ----

        internal void SortDirectionChanged(Column column)
        {
            if (column.SortDirection == SortDirection.None) SortedColumns.RemoveItem(column);
            else if (!SortedColumns.Contains(column)) SortedColumns.AddItem(column);
            RowsChanged();
        }

        /// <summary>Marks the order and the groups out of date; they are made again before the next use.</summary>
        internal void RowsChanged()
        {
            structureDirty = true;
            gridControl?.InvalidateLayout();
        }

        /// <summary>Groups the rows again at once from GroupTemplates.</summary>
        public void UpdateGrouping()
        {
            structureDirty = true;
            EnsureStructure();
        }

        internal object GetFieldValue(DataRow row, string field)
        {
            Column column = Columns[field];
            if (column != null) return row.Cells[column]?.Value;
            PropertyDescriptor property = FindProperty(field);
            return property != null && row.SourceItem != null ? property.GetValue(row.SourceItem) : null;
        }

        internal static int CompareValues(object a, object b)
        {
            bool aNull = a == null || a is DBNull, bNull = b == null || b is DBNull;
            if (aNull || bNull) return aNull == bNull ? 0 : aNull ? -1 : 1;
            if (a is string sa && b is string sb) return string.Compare(sa, sb, StringComparison.CurrentCultureIgnoreCase);
            if (a is IComparable ca && a.GetType() == b.GetType()) return ca.CompareTo(b);
            try
            {
                return Comparer.Default.Compare(a, b);
            }
            catch (ArgumentException)
            {
                return string.Compare(Convert.ToString(a), Convert.ToString(b), StringComparison.CurrentCultureIgnoreCase);
            }
        }

        internal void EnsureStructure()
        {
            if (!structureDirty || rebuilding) return;
            rebuilding = true;
            try
            {
                structureDirty = false;
                var sorted = DataRows.Cast<DataRow>().Select((row, index) => new { row, index }).ToList();
                Column[] sortColumns = SortedColumns.Cast<Column>().ToArray();
                if (sortColumns.Length > 0)
                {
                    sorted.Sort((x, y) =>
                    {
                        foreach (Column column in sortColumns)
                        {
                            object a = x.row.Cells[column]?.Value, b = y.row.Cells[column]?.Value;
                            int c = column.DataComparer != null ? column.DataComparer.Compare(a, b) : CompareValues(a, b);
                            if (c != 0) return column.SortDirection == SortDirection.Descending ? -c : c;
                        }
                        return x.index.CompareTo(y.index);
                    });
                }
                var collapsedState = new Dictionary<string, bool>();
                SaveCollapsed(this, "", collapsedState);
                groups.ClearItems();
                rows.Clear();
                List<DataRow> ordered = sorted.Select(x => x.row).ToList();
                if (GroupTemplates.Count == 0)
                {
                    rows.AddRange(ordered);
                    foreach (DataRow row in ordered) row.Attach(this, this);
                }
                else
                {
                    BuildGroups(this, ordered, 0, "", collapsedState);
                }
                gridControl?.RaiseGroupingUpdated();
            }
            finally
            {
                rebuilding = false;
            }
        }

        private static void SaveCollapsed(GroupBase parent, string path, Dictionary<string, bool> state)
        {
            foreach (Group group in parent.groups)
            {
                string key = path + "\u0001" + Convert.ToString(group.key);
                state[key] = group.Collapsed;
                SaveCollapsed(group, key, state);
            }
        }

        private void BuildGroups(GroupBase parent, List<DataRow> list, int level, string path, Dictionary<string, bool> collapsedState)
        {
            var template = (Group)GroupTemplates[level];
            var buckets = new List<KeyValuePair<object, List<DataRow>>>();
            var index = new Dictionary<object, List<DataRow>>();
            foreach (DataRow row in list)
            {
                object key = GetFieldValue(row, template.GroupBy) ?? DBNull.Value;
                if (!index.TryGetValue(key, out List<DataRow> bucket))
                {
                    bucket = new List<DataRow>();
                    index[key] = bucket;
                    buckets.Add(new KeyValuePair<object, List<DataRow>>(key, bucket));
                }
                bucket.Add(row);
            }
            Column groupColumn = Columns[template.GroupBy];
            bool descending = groupColumn?.SortDirection == SortDirection.Descending;
            IComparer comparer = groupColumn?.DataComparer;
            Comparison<object> compare = (a, b) => comparer != null ? comparer.Compare(a, b) : CompareValues(a, b);
            buckets = buckets.OrderBy(b => b.Key, Comparer<object>.Create((a, b) => descending ? -compare(a, b) : compare(a, b))).ToList();
            foreach (KeyValuePair<object, List<DataRow>> bucket in buckets)
            {
                Group group = template.Instantiate();
                group.key = bucket.Key;
                group.parentGroup = parent;
                group.ownerGrid = this;
                string key = path + "\u0001" + Convert.ToString(bucket.Key);
                if (collapsedState.TryGetValue(key, out bool collapsed)) group.Collapsed = collapsed;
                parent.groups.AddItem(group);
                if (level + 1 < GroupTemplates.Count) BuildGroups(group, bucket.Value, level + 1, key, collapsedState);
                else
                {
                    group.rows.AddRange(bucket.Value);
                    foreach (DataRow row in bucket.Value) row.Attach(this, group);
                }
                foreach (Row row in group.HeaderRows) row.Attach(this, group);
                foreach (Row row in group.FooterRows) row.Attach(this, group);
                gridControl?.RaiseGroupAdded(group, bucket.Value[0]);
            }
        }

        // ---- detail grids ----

        /// <summary>Makes the detail grids of every data row again from DetailGridTemplates.</summary>
        public void UpdateDetailGrids()
        {
            foreach (DataRow row in DataRows) CreateDetailGrids(row);
            gridControl?.InvalidateLayout();
        }

        internal void CreateDetailGrids(DataRow row)
        {
            row.detailGrids.ClearItems();
            foreach (DetailGrid template in DetailGridTemplates)
            {
                DetailGrid detail = template.Instantiate();
                detail.ParentDataRow = row;
                detail.SetGridControl(gridControl);
                row.detailGrids.AddItem(detail);
                gridControl?.RaiseInitializingDetailGrid(detail);
            }
        }

        internal void SetGridControl(GridControl grid)
        {
            gridControl = grid;
            foreach (DataRow row in DataRows)
                foreach (DetailGrid detail in row.DetailGrids) detail.SetGridControl(grid);
        }

        /// <summary>Makes a new, empty detail grid with this one's columns, rows and templates.</summary>
        protected virtual DetailGrid CreateInstance()
        {
            var copy = (DetailGrid)Activator.CreateInstance(GetType(), true);
            copy.CopyTemplate(this);
            return copy;
        }

        internal DetailGrid Instantiate() => CreateInstance();

        internal void CopyTemplate(DetailGrid template)
        {
            CopyFrom(template);
            SideMargin = template.SideMargin.Clone();
            ReadOnly = template.ReadOnly;
            Collapsed = template.Collapsed;
            var map = new Dictionary<Column, Column>();
            foreach (Column column in template.displayOrder.Concat(template.Columns.Cast<Column>()).Distinct())
            {
                var copy = (Column)column.MemberwiseCopy();
                copy.parentGrid = null;
                map[column] = copy;
            }
            foreach (Column column in template.Columns) Columns.Add(map[column]);
            displayOrder.Clear();
            displayOrder.AddRange(template.displayOrder.Select(c => map[c]));
            foreach (Column column in template.SortedColumns) SortedColumns.AddItem(map[column]);
            var rowTemplate = (DataRow)template.DataRowTemplate.Instantiate();
            rowTemplate.RemapColumns(map);
            DataRowTemplate = rowTemplate;
            foreach (Row row in template.HeaderRows)
            {
                Row copy = row.Instantiate();
                (copy as CellRow)?.RemapColumns(map);
                HeaderRows.Add(copy);
            }
            foreach (Row row in template.FooterRows)
            {
                Row copy = row.Instantiate();
                (copy as CellRow)?.RemapColumns(map);
                FooterRows.Add(copy);
            }
            foreach (Group group in template.GroupTemplates) GroupTemplates.Add(group.Instantiate());
            foreach (DetailGrid detail in template.DetailGridTemplates) DetailGridTemplates.AddItem(detail);
            foreach (VisualGridElementStyle style in template.DataRowTemplateStyles) DataRowTemplateStyles.Add(style);
        }
    }
}
