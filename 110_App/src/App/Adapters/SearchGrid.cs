/*
 * Exposes the search results grid to the dialog controller. It holds the result table, a list of
 * pending rows kept parallel to it, the list definition and the layout, and maps grid rows back to
 * data rows. The definition comes from the options' Source or, failing that, the first entry of
 * SourceList, and the options also decide between single and multiple selection. Lookups by grid
 * index use PendingRows first and fall back to the grid's bound table.
 */
using System.Collections;
using System.Data;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using App.Grid;
using App.Search;
using Dialogs2;

namespace App.Adapters
{
    /// <summary>
    /// Представляет источник строк для грида результатов поиска.
    /// </summary>
    [ComVisible(true)]
    public class SearchGrid : NotifierBase, IRowSource
    {
        private DataTable _table;

        public readonly ColumnSpec Options;

        /// <summary>
        /// Представляет описание списка, по которому выполняется поиск.
        /// </summary>
        public readonly ListSource Definition;

        /// <summary>
        /// Rows looked up by grid index; for indexes below its count they take precedence over the
        /// bound table's rows.
        /// </summary>
        public ArrayList PendingRows;

        public GridLayout Query;

        private readonly ArrayList _cachedRows;

        public DataTable Table { get => _table; set => _table = value; }

        public bool IsFilterEnabled => Definition.HasBlankRow;

        public bool HasCurrentRow => CurrentGridRow != null;

        public SearchDialog2 GetDialog()
        {
            return (SearchDialog2)Dialog.Children;
        }

        /// <summary>
        /// Возвращает строку данных, соответствующую текущей строке грида
        /// </summary>
        /// <returns></returns>
        public DataRow Row => CurrentGridRow != null ? GetDataRow(CurrentGridRow.Index) : null;

        /// <summary>
        /// Возвращает строки данных, соответствующие выделенным строкам грида
        /// </summary>
        /// <returns></returns>
        public ArrayList Filtered(bool useCachedRows)
        {
            // With useCachedRows, a non-empty cache is returned as is and the grid selection is
            // not read.
            if (useCachedRows && GetCachedRows().Count > 0)
            {
                return GetCachedRows();
            }

            // A null selection returns null, not an empty list.
            if (Information.IsNothing(Dialog.ContentGrid.Grid.SelectedRows))
            {
                return null;
            }

            ArrayList rows = new ArrayList();
            foreach (Xceed.Grid.DataRow row in Dialog.ContentGrid.Grid.SelectedRows)
            {
                rows.Add(GetDataRow(row.Index));
            }
            return rows;
        }

        private SearchDialog Dialog => (SearchDialog)Source;

        private Xceed.Grid.DataRow CurrentGridRow => (Xceed.Grid.DataRow)Dialog.ContentGrid.Grid.CurrentRow;

        /// <summary>
        /// Reads the data source through the current row's grid control, so it needs a current row.
        /// </summary>
        private DataTable SourceTable => (DataTable)CurrentGridRow.GridControl.DataSource;

        public ArrayList GetCachedRows()
        {
            return _cachedRows;
        }

        public SearchGrid(INodeContainer container, ColumnSpec options) : base(container)
        {
            PendingRows = new ArrayList();
            _cachedRows = new ArrayList();
            Options = options;

            // An explicit Source wins; otherwise the first SourceList entry is used, which is null
            // when the list is empty.
            if (Options.Source == null)
            {
                Definition = options.SourceList.FirstOrDefault();
            }
            else
            {
                Definition = Options.Source;
            }

            // Options marked IsHidden allow extended multi-row selection; all others allow one
            // row.
            Dialog.ContentGrid.Grid.SelectionMode = options.IsHidden ? SelectionMode.MultiExtended : SelectionMode.One;
        }

        private DataRow GetDataRow(int index)
        {
            // Example: with 3 pending rows, index 2 returns PendingRows[2] and index 5 returns row
            // 5 of the grid's data source.
            if (PendingRows.Count > index)
            {
                return (DataRow)PendingRows[index];
            }
            return SourceTable.Rows[index];
        }
    }
}
