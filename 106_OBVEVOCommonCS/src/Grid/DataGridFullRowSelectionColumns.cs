/*
 * Column styles that paint the row at the CurrencyManager's current position with the shared
 * selection brushes, so the whole row looks selected. The bool column always aborts editing. The
 * text column raises events around each step: SetCellEditState before editing, SetCellFormat
 * before painting, CellValueChanging and CellValueChanged around storing a value, and
 * CellValueCommit before committing the TextBox text. The column index given to handlers is this
 * column's position in its table style's GridColumnStyles.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace OBVEVO.Common.CS.Grid {
	public class FullRowSelectionBoolColumn : DataGridBoolColumn {
		protected override void Edit(CurrencyManager source, 
			int rowNum, Rectangle bounds, bool readOnly, 
			string instantText, bool cellIsVisible) {
			// disable editing
			this.Abort(rowNum);
		}

		protected override void Paint(Graphics g, Rectangle bounds,
			CurrencyManager source, int rowNum,
			Brush backBrush, Brush foreBrush, bool alignToRight) {
			try {
				// The finally block makes sure base painting runs even if reading Position throws.
				if (source.Position == rowNum) {
					backBrush = OBVEVO.Common.CS.Grid.GridBrushes.SelectionBackBrush;
					foreBrush = OBVEVO.Common.CS.Grid.GridBrushes.SelectionForeBrush;
				}
			} finally {
				base.Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight);
			}
		}
	}

	public class FullRowSelectionTextColumn : DataGridTextBoxColumn {
		#region Events

		public event FormatCellEventHandler SetCellFormat;
		public event CellEditStateEventHandler SetCellEditState;
		public event CellValueCommitEventHandler CellValueCommit;
		public event CellValueChangingEventHandler CellValueChanging;
		public event CellValueChangedEventHandler CellValueChanged;

		#endregion Events

		protected override void Edit(CurrencyManager source, int rowNum, 
			Rectangle bounds, bool readOnly, string instantText, bool cellIsVisible) {
			// disable edit unless a handler allows it
			int	colNum = this.DataGridTableStyle.GridColumnStyles.IndexOf(this);
			DataGridCellEditStateEventArgs	e = new DataGridCellEditStateEventArgs(rowNum, colNum, this.GetColumnValueAtRow(source, rowNum), source);
				
			if (this.SetCellEditState != null)
				this.SetCellEditState(this, e);

			// Without a handler, e.ReadOnly stays true and every edit is aborted; the readOnly
			// parameter plays no part in this decision.
			if (e.ReadOnly) {
				this.Abort(rowNum);
				return;
			}
			
			base.Edit(source, rowNum, bounds, readOnly, instantText, cellIsVisible);
		}

		protected override void Paint( Graphics g, Rectangle bounds,
			CurrencyManager source, int rowNum,
			Brush backBrush, Brush foreBrush, bool alignToRight)
		{
			int	colNum = this.DataGridTableStyle.GridColumnStyles.IndexOf(this);
			DataGridFormatCellEventArgs	e = new DataGridFormatCellEventArgs(rowNum, colNum, this.GetColumnValueAtRow(source, rowNum), source);
			
			if (this.SetCellFormat != null)
				this.SetCellFormat(this, e);
			
			try {
				bool	drawBase = true;

				// alternative background for selected row
				if (source.Position == rowNum) {
					backBrush = OBVEVO.Common.CS.Grid.GridBrushes.SelectionBackBrush;
					if(e.ForeBrush != null)
						foreBrush = e.ForeBrush;
					else
						foreBrush = OBVEVO.Common.CS.Grid.GridBrushes.SelectionForeBrush;
				} else {
					// alternative backgrounds and texts for all rows
					if (e.BackBrush != null)
						backBrush = e.BackBrush;
					
					if (e.ForeBrush != null)
						foreBrush = e.ForeBrush;
				}

				// check for custom formatting
				if (e.TextFont != null || e.Text != String.Empty) {
					g.FillRectangle(backBrush, bounds);

					try {
						Font TextFont;

						// determine the font to draw text
						if (e.TextFont == null)
							TextFont = this.DataGridTableStyle.DataGrid.Font;
						else
							TextFont = e.TextFont;

						// the width of the 'c' character is used to caculate the number of
						//  characters that can be drawn in the bounds rectangle
						int wChar = (int)Math.Ceiling(g.MeasureString("c", TextFont, 
							20, StringFormat.GenericTypographic).Width);

						// determine the text to print
						string row;
						// With no custom text, the column value is formatted using the column's
						// Format; for example, "n" turns 1234.5 into a grouped number with two
						// decimals under the current culture.
						if (e.Text == String.Empty) {
							if (Format != String.Empty)
								row = String.Format("{0:" + Format + "}", 
									this.GetColumnValueAtRow(source, rowNum));
							else
								row = this.GetColumnValueAtRow(source, rowNum).ToString();
						} else
							row = e.Text;

						// draw the text in the Bounds rectangle
						int nchar = Math.Min(row.Length, bounds.Width / wChar);
						try {
							// Left-aligned text is drawn at the cell origin 2 px down. Other
							// alignments draw into the full bounds with NoWrap and a Far or Center
							// alignment.
							if (this.DataGridTableStyle.GridColumnStyles[colNum].Alignment == HorizontalAlignment.Left)
								g.DrawString(row.Substring(0,nchar), TextFont, 
									foreBrush, bounds.X, bounds.Y + 2);
							else {
								StringFormat strFormat = new StringFormat(StringFormatFlags.NoWrap);
								switch (this.DataGridTableStyle.GridColumnStyles[colNum].Alignment) {
									case HorizontalAlignment.Right:
										strFormat.Alignment = StringAlignment.Far;
										break;
									case HorizontalAlignment.Center:
										strFormat.Alignment = StringAlignment.Center;
										break;
								}
								g.DrawString(row.Substring(0, nchar), TextFont, 
									foreBrush, bounds, strFormat);
							}
						} catch (Exception Ex) {
							Console.WriteLine(Ex.Message.ToString());
						}
					} catch { }

					// signals to draw the text only (no further drawing)
					drawBase = false;
				}
        
				// check if want to suppress base class drawing
				if(e.UseBaseClassDrawing == false)
					drawBase = false;

				// default drawing
				if(drawBase)
					base.Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight);
			} finally {
				// The dispose flags are applied even when drawing throws, so handler-created
				// objects are released on every path.
				if(e!=null) {
					if(e.BackBrushDispose)
						e.BackBrush.Dispose();
					if(e.ForeBrushDispose)
						e.ForeBrush.Dispose();
					if(e.TextFontDispose)
						e.TextFont.Dispose();
				}
			}
		}

		/// <summary>
		/// CellValueChanging can replace e.Value before the base class stores it; CellValueChanged
		/// fires only after the store succeeds.
		/// </summary>
		protected override void SetColumnValueAtRow(CurrencyManager source, int rowNum, object value) {
			// notify OnCellValueChanging event
			int	colNum = this.DataGridTableStyle.GridColumnStyles.IndexOf(this);
			DataGridCellValueChangingEventArgs	e = new DataGridCellValueChangingEventArgs(rowNum, colNum, source, value);
			
			if (this.CellValueChanging != null)
				this.CellValueChanging(this, e);

      // default action
			base.SetColumnValueAtRow(source, rowNum, e.Value);

			// notify OnCellValueChanged event
			DataGridCellEventArgs	e2 = new DataGridCellEventArgs(rowNum, colNum, source);
			
			if (this.CellValueChanged != null)
				this.CellValueChanged(this, e2);
		}

		protected override bool Commit(CurrencyManager dataSource, int rowNum) {
			// notify OnCellValueCommit event
			if (this.TextBox != null) {
				int	colNum = this.DataGridTableStyle.GridColumnStyles.IndexOf(this);
				DataGridCellValueCommitEventArgs	e = new DataGridCellValueCommitEventArgs(rowNum, colNum, dataSource, this.TextBox.Text);
			
				if (this.CellValueCommit != null)
					this.CellValueCommit(this, e);
			
        // The handler's possibly rewritten text is put back into the TextBox, so base.Commit
        // stores that text.
        TextBox.Text = e.Value;
			}

			// default action
			return base.Commit(dataSource, rowNum);
		}
	}
}
