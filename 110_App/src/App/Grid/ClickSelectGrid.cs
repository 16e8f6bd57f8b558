/*
 * A DataGrid that ignores mouse moves and presses over row-resize zones. It turns a single left
 * click on any cell into a synthetic pair of messages sent to its own window just left of the
 * row's first cell, carrying the current Ctrl and Shift state. SelectOnClick turns this redirect
 * off.
 */
namespace App.Grid {
    public class ClickSelectGrid : System.Windows.Forms.DataGrid {
        protected override void OnMouseMove(System.Windows.Forms.MouseEventArgs e) {
            if (HitTest(new System.Drawing.Point(e.X, e.Y)).Type == System.Windows.Forms.DataGrid.HitTestType.RowResize) {
                return;
            }
            base.OnMouseMove(e);
        }
        protected override void OnMouseDown(System.Windows.Forms.MouseEventArgs e) {
            System.Windows.Forms.DataGrid.HitTestInfo hitInfo = HitTest(new System.Drawing.Point(e.X, e.Y));
            if (hitInfo.Type == System.Windows.Forms.DataGrid.HitTestType.RowResize) {
                return;
            }
            // Only a single left click on a real cell, with SelectOnClick on, is redirected; other
            // presses outside resize zones reach the base grid.
            if (e.Button == System.Windows.Forms.MouseButtons.Left && e.Clicks == 1 && hitInfo.Column >= 0 && hitInfo.Row >= 0 && SelectOnClick) {
                ClickRow(hitInfo.Row);
                return;
            }
            base.OnMouseDown(e);
        }
        private void ClickRow(int row) {
            if (row >= 0) {
                System.Drawing.Rectangle cellBounds = GetCellBounds(row, 0);
                // Example: a first cell at left 40 and top 60 gives the point (38, 62), packed
                // into one int by NativeMethods.MakeLong.
                int position = NativeMethods.MakeLong(cellBounds.Left - 2, cellBounds.Top + 2);
                // The flags add up: 1 alone, 9 with Ctrl, 5 with Shift, 13 with both.
                int keyFlags = 1;
                if ((System.Windows.Forms.Control.ModifierKeys & System.Windows.Forms.Keys.Control) != 0) {
                    keyFlags += 8;
                }
                if ((System.Windows.Forms.Control.ModifierKeys & System.Windows.Forms.Keys.Shift) != 0) {
                    keyFlags += 4;
                }
                // Both messages go to the grid's own handle with the same flags and the same
                // point.
                NativeMethods.SendMessage(Handle, 513, keyFlags, position);
                NativeMethods.SendMessage(Handle, 514, keyFlags, position);
            }
        }
        public bool SelectOnClick = true;
    }
}
