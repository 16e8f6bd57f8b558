/*
 * Carries event data for a grid cell: row and column indexes plus the CurrencyManager behind the
 * grid. Indexes use get/set method pairs rather than properties, and the data manager can only be
 * read.
 */
namespace App.Grid {
    public class CellEventArgs : System.EventArgs {
        protected int ColumnIndexValue;
        protected int RowIndexValue;
        protected System.Windows.Forms.CurrencyManager DataManagerValue;
        /// <summary>
        /// Subclasses hide this method and RowIndex with new methods, so which version runs depends
        /// on the static type of the variable.
        /// </summary>
        public int ColumnIndex() {
            return ColumnIndexValue;
        }
        public void ColumnIndex(int value) {
            ColumnIndexValue = value;
        }
        public int RowIndex() {
            return RowIndexValue;
        }
        public void RowIndex(int value) {
            RowIndexValue = value;
        }
        public System.Windows.Forms.CurrencyManager DataManager() {
            return DataManagerValue;
        }
        public CellEventArgs(int rowIndex, int columnIndex, System.Windows.Forms.CurrencyManager dataManager) {
            RowIndexValue = rowIndex;
            ColumnIndexValue = columnIndex;
            DataManagerValue = dataManager;
        }
    }
}
