/*
 * Editing args that add the cell's value and a cancel flag starting at true, returned by
 * ColumnIndex() and RowIndex(), which hide the base index methods; Cancel sets the flag.
 */
namespace Contracts.Mapping {
    public class CellEditingEventArgs : global::App.Grid.CellEventArgs {
        private object cellValue;
        private bool cancel;
        public new object ColumnIndex() {
            return cellValue;
        }
        public new bool RowIndex() {
            return cancel;
        }
        public void Cancel(bool value) {
            cancel = value;
        }
        public CellEditingEventArgs(int rowIndex, int columnIndex, object value, System.Windows.Forms.CurrencyManager dataManager) : base(rowIndex, columnIndex, dataManager) {
            cellValue = value;
            cancel = true;
        }
    }
}
