/*
 * Shows boolean values in a column that cannot be edited, and paints the current row with light
 * gray and dark red brushes before the base column draws it.
 */
namespace App.Grid {
    public class BoolColumn : System.Windows.Forms.DataGridBoolColumn {
        protected override void Edit(System.Windows.Forms.CurrencyManager source, int rowNum, System.Drawing.Rectangle bounds, bool readOnly, string instantText, bool cellIsVisible) {
            // Aborts every edit request at once, so the cell keeps its value.
            this.Abort(rowNum);
        }
        protected override void Paint(System.Drawing.Graphics graphics, System.Drawing.Rectangle bounds, System.Windows.Forms.CurrencyManager source, int rowNum, System.Drawing.Brush backBrush, System.Drawing.Brush foreBrush, bool alignToRight) {
            try {
                if (source.Position == rowNum) {
                    backBrush = GridBrushes.LightGrayBrush;
                    foreBrush = GridBrushes.DarkRedBrush;
                }
            } finally {
                // The finally block makes sure the base paint still runs with whichever brushes
                // were chosen, even if reading the position throws.
                base.Paint(graphics, bounds, source, rowNum, backBrush, foreBrush, alignToRight);
            }
        }
        public BoolColumn() {
        }
    }
}
