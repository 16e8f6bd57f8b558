/*
 * Value args whose ColumnIndex() hides the base index method and returns the cell value, which
 * handlers can replace through Value.
 */
namespace Contracts.Mapping {
    public class CellValueEventArgs : global::App.Grid.CellEventArgs {
        private object cellValue;
        public new object ColumnIndex() {
            return cellValue;
        }
        public void Value(object value) {
            cellValue = value;
        }
        public CellValueEventArgs(int rowIndex, int columnIndex, System.Windows.Forms.CurrencyManager dataManager, object value) : base(rowIndex, columnIndex, dataManager) {
            cellValue = value;
        }
    }
}
