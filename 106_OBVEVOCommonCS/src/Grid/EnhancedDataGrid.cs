/*
 * A DataGrid that stops row resizing by ignoring mouse moves and presses on row-resize borders. It
 * imitates ListView-style multiple selection by turning a single left click on a cell into
 * synthesized left-button down and up messages that carry the Ctrl and Shift state.
 */
using System; 
using System.Drawing;
using System.Windows.Forms;

namespace OBVEVO.Common.CS.Grid
{
	public class EnhancedDataGrid: DataGrid
	{
		/// <summary>
		/// When false, clicks on cells go straight to the base DataGrid handling.
		/// </summary>
		public bool MultiRowSelect = true;
		
		protected override void OnMouseMove( MouseEventArgs e )
		{
			DataGrid.HitTestInfo	hi = this.HitTest(new Point(e.X, e.Y));
			
			// suppress row resizing
			if (hi.Type == DataGrid.HitTestType.RowResize)
				return;
			
			base.OnMouseMove (e);
		}

		protected override void OnMouseDown( MouseEventArgs e )
		{
			DataGrid.HitTestInfo	hi = this.HitTest(new Point(e.X, e.Y));

			// suppress row resizing
			if (hi.Type == DataGrid.HitTestType.RowResize)
				return;

			// emulation of multiple selection with mouse and Ctrl+Click as in ListView
			if (e.Button == MouseButtons.Left && e.Clicks == 1 && 
				hi.Column >= 0 && hi.Row >= 0 && 
				this.MultiRowSelect) {
				MouseEmulation(hi.Row);
			} else {
				base.OnMouseDown(e);
			}
		}

		void MouseEmulation(int row) {
			if (row >= 0) {
				System.Drawing.Rectangle	rect = this.GetCellBounds(row, 0);
				// The synthesized point is 2 px left of and 2 px below the top-left corner of the
				// row's column-0 cell, packed into one message parameter.
				int		lowWord = WinAPI.MakeLong(rect.Left - 2, rect.Top + 2);
				int		keyState = WinAPI.MK_LBUTTON; 

				// The Ctrl and Shift bits are added to the key state, so the grid applies its own
				// add-to-selection and range selection.
				if ((ModifierKeys & Keys.Control) != 0)
					keyState += WinAPI.MK_CONTROL;

				if ((ModifierKeys & Keys.Shift) != 0)
					keyState += WinAPI.MK_SHIFT;

				// send mouse click event to retrive row selection effect
				WinAPI.SendMessage(this.Handle, WinAPI.WM_LBUTTONDOWN, keyState, lowWord);
				WinAPI.SendMessage(this.Handle, WinAPI.WM_LBUTTONUP, keyState, lowWord);
			}
		}
	}
}
