using System;
using System.Collections;
using System.Data;
using System.Linq;
using System.Runtime.InteropServices;
using App.Adapters;
using App.Grid;
using App.Search;
using Dialogs2;

namespace App.Processing
{
    [ComVisible(true)]
    public class GridRowSelector : NotifierBase, IRowSource
    {
        private DataTable table;
        public ColumnSpec Source2;
        public ListSource CurrentItem;
        public ListSource[] Items;
        public ArrayList RowCache;
        public GridLayout State;
        private ArrayList selectedRows;
        private bool isSuppressed;
        public DataRow OverrideRow;

        public DataTable Table() { return this.table; }

        public void Table(DataTable value) { this.table = value; }

        public RecordState PrimaryView() { return Source2.Mode; }

        public bool IsItemEnabled() { return CurrentItem.HasBlankRow; }


        /// <summary>
        /// Picks the list source: an explicit Source wins and the whole SourceList becomes Items;
        /// otherwise the first list entry is used, and Items is set only when there is more than
        /// one entry, so it stays null for a single source.
        /// </summary>
        public GridRowSelector(INodeContainer container, ColumnSpec spec)
            : base(container)
        {
            this.RowCache = new ArrayList();
            this.selectedRows = new ArrayList();

            this.OverrideRow = null;

            this.Source2 = spec;

            if (Source2.Source is null == true)
            {
                if (spec.SourceList.Count() > 1)
                {
                    this.Items = spec.SourceList;
                    this.CurrentItem = spec.SourceList.FirstOrDefault();
                }
                else
                {
                    this.CurrentItem = spec.SourceList.FirstOrDefault();
                }
            }
            else
            {
                this.CurrentItem = Source2.Source;
                this.Items = spec.SourceList;
            }

            // When spec.IsHidden is true the result grid allows extended multi-row selection;
            // otherwise only one row can be selected.
            this.Host().resultGrid.Grid().SelectionMode = spec.IsHidden
                ? System.Windows.Forms.SelectionMode.MultiExtended
                    : System.Windows.Forms.SelectionMode.One;
        }

        private SearchForm Host() { return (SearchForm)this.Source(); }

        public ContactLookupDialog ViewModel() { return (ContactLookupDialog)this.Host().Children(); }

        public Xceed.Grid.DataRow CurrentRow() { return (Xceed.Grid.DataRow)this.Host().resultGrid.Grid().CurrentRow; }
        /// <summary>
        /// Позволяет получить DataTable источника данных грида, к которому относится текущая строка.
        /// </summary>
        public DataTable GridDataTable()
        {
            return (DataTable)this.CurrentRow().GridControl.DataSource;
        }
        /// <summary>
        /// Вернет строку, на которой располагается текущий курсор
        /// </summary>
        public DataRow Row()
        {
            // OverrideRow takes precedence over the grid cursor; with no override and no current
            // grid row the result is null.
            return this.OverrideRow is not null ? this.OverrideRow : (this.CurrentRow() is null ? null : this.RowAt(this.CurrentRow().Index));
        }

        /// <summary>
        /// Вернет выбранные строки грида. Если ничего не выбрано, будет возвращено значение null.
        /// </summary>
        /// <param name="useCached">В случае, если значение истина и ранее сохраненные строки имеются, будут возвращены они</param>
        public ArrayList Filtered(bool useCached)
        {
            // The cached list is returned only when it is non-empty, so an empty cache always
            // falls through to a fresh read of the grid.
            if (useCached && this.SelectedRows().Count > 0) return this.SelectedRows(); // Если остались строки с прошлого возможного прочтения
            var result = new ArrayList();

            // Выдана конкретная строка, с которой требовалось работать
            if (this.OverrideRow is not null)
            {
                // An override row yields a one-element list and the grid selection is ignored.
                result.Add(this.OverrideRow); return result;
            }

            // Заполняем список выделенных строк
            if (this.Host().resultGrid.Grid().SelectedRows is not null)
            {
                // Вернем выделенные строки
                IEnumerator rows = default;
                try
                {
                    rows = ((IEnumerable)this.Host().resultGrid.Grid().SelectedRows).GetEnumerator();
                    while (rows.MoveNext())
                    {
                        Xceed.Grid.DataRow row = (Xceed.Grid.DataRow)rows.Current;
                        // Grid row indexes are mapped through RowAt, so cached rows replace table
                        // rows at the same index.
                        result.Add(this.RowAt(row.Index));
                    }
                }
                finally
                {
                    // Dispose is called only if the enumerator implements IDisposable, mirroring
                    // what foreach does.
                    if (rows is IDisposable disposable) disposable.Dispose();
                }

                return result; // Список выделенных строк
            }
            else
            {
                // Null is returned only when the grid's SelectedRows is null; an empty selection
                // gives an empty list.
                return null; // Ничего не выбрано
            }
        }

        public ArrayList SelectedRows() { return this.selectedRows; }
        // Вернет элемент DataRow по его индексу. При наличии строки в кэше она будет взята оттуда
        private DataRow RowAt(int index)
        {
            // The cache is used only when it reaches past index, so a cache shorter than the table
            // serves the leading rows and the table serves the rest; this assumes the cache keeps
            // the grid's row order.
            return this.RowCache.Count > index ? (DataRow)this.RowCache[index] : this.GridDataTable().Rows[index];
        }

        public bool HasCurrentRow() { return this.CurrentRow() is not null; }

        public bool IsSuppressed() { return this.isSuppressed; }

        public void IsSuppressed(bool value) { this.isSuppressed = value; }
    }
}
