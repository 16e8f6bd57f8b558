/*
 * Paints an Xceed grid column header cell with its own text placement, a sort arrow image and a
 * light grey bottom rule instead of the themed background. PaintBackground and PaintForeground
 * both build a ColumnHeaderUIState through the static GetHeaderUIState and ask the theme for text
 * and glyph rectangles. The foreground then shifts the text for the first visible column and for
 * non-left alignment, draws it, and positions the arrow with GetTextLocation. The two arrow images
 * are loaded on first use and cached per cell.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using App.Resources;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Xceed.Grid;
using Xceed.UI;
using Xceed.Utils.Collections;

namespace Dialogs2
{
	[ComVisible(true)]
	public class SortableHeaderCell : ColumnManagerCell
	{
		/// <summary>
		/// Pixels added to the text start of the first visible column when the grid has groups.
		/// </summary>
		private const int GroupedIndent = 20;

		/// <summary>
		/// Pixels added to the text start of the first visible column in place of GroupedIndent
		/// when the grid has no groups.
		/// </summary>
		private const int DefaultIndent = 3;

		/// <summary>
		/// Gap in pixels between the header text and the sort arrow.
		/// </summary>
		private const int ArrowSpacing = 2;

		/// <summary>
		/// Filled on first request by GetSortAscendingImage; its width also sets how much room is
		/// reserved for the arrow.
		/// </summary>
		protected Image SortAscendingImage;

		protected Image SortDescendingImage;

		public SortableHeaderCell(Column column)
            : base(column)
		{
		}

		public SortableHeaderCell(SortableHeaderCell template)
            : base(template)
		{
		}

		[System.Runtime.CompilerServices.SpecialName]
		protected bool HasGroups()
		{
			// True as soon as any grouping exists on the parent grid, which switches the first
			// column's indent from 3 to 20 pixels.
			return ((ListBase)base.ParentGrid.Groups).Count > 0;
		}

		[System.Runtime.CompilerServices.SpecialName]
		protected bool IsFirstColumn()
		{
			// Uses VisibleIndex, so a hidden leading column does not count here; GetHeaderUIState,
			// by contrast, works from Index.
			return ((ColumnManagerCell)this).ParentColumn.VisibleIndex == 0;
		}

		[System.Runtime.CompilerServices.SpecialName]
		protected Image GetSortAscendingImage()
		{
			// Loaded once per cell; the file name comes from StringTable rather than from the
			// ImageResources constants.
			if (this.SortAscendingImage == null)
			{
				this.SortAscendingImage = ImageResources.LoadIcon(StringTable.BOM());
			}
			return this.SortAscendingImage;
		}

		[System.Runtime.CompilerServices.SpecialName]
		protected Image GetSortDescendingImage()
		{
			if (this.SortDescendingImage == null)
			{
				this.SortDescendingImage = ImageResources.LoadIcon(StringTable.BOm());
			}
			return this.SortDescendingImage;
		}

		/// <summary>
		/// Does not call the base implementation, so no themed header background is drawn; after
		/// computing the header state and the theme rectangles, the bottom rule is the only thing
		/// painted.
		/// </summary>
		protected override void PaintBackground(GridPaintEventArgs e)
		{
			ColumnManagerCell.ColumnManagerCellMouseState mouseState = base.MouseState;
			bool pressed = mouseState == ColumnManagerCell.ColumnManagerCellMouseState.Pressed || mouseState == ColumnManagerCell.ColumnManagerCellMouseState.Captured;
			ColumnHeaderUIState columnHeaderUIState = SortableHeaderCell.GetHeaderUIState(e.Printing, base.RectangleToScreen(e.ClientRectangle), ((ColumnManagerCell)this).ParentColumn, base.Alignment, base.HotTracking, pressed);
			Rectangle displayRectangle = e.DisplayRectangle;
			Rectangle textRectangle;
			Rectangle glyphRectangle;
			base.Theme.CalculateColumnHeaderRectangles(displayRectangle, columnHeaderUIState, base.GridControl.RightToLeft == RightToLeft.Yes, 8, out textRectangle, out glyphRectangle);
			this.DrawBottomBorder(e.Graphics, displayRectangle);
		}

		protected override void PaintForeground(GridPaintEventArgs e)
		{
			ICellEditor currentEditor = ((ColumnManagerCell)this).CurrentEditor;
			// Nothing is painted while an in-place editor is active, or when a cell viewer reports
			// it painted the value itself; empty header text paints nothing either, arrow
			// included.
			if (currentEditor == null || !currentEditor.InPlace)
			{
				ICellViewer cellViewer = ((ColumnManagerCell)this).CellViewer;
				if (cellViewer == null || !cellViewer.PaintCellValue(e, this))
				{
					if (((AbstractCell)this).GetTextToPaint().Length != 0)
					{
						Theme theme = base.Theme;
						ColumnManagerCell.ColumnManagerCellMouseState mouseState = ((ColumnManagerCell)this).MouseState;
						bool pressed = mouseState == ColumnManagerCell.ColumnManagerCellMouseState.Pressed || mouseState == ColumnManagerCell.ColumnManagerCellMouseState.Captured;
						ColumnHeaderUIState columnHeaderUIState = SortableHeaderCell.GetHeaderUIState(e.Printing, base.RectangleToScreen(e.ClientRectangle), ((ColumnManagerCell)this).ParentColumn, base.Alignment, base.HotTracking, pressed);
						Rectangle textRectangle;
						Rectangle glyphRectangle;
						theme.CalculateColumnHeaderRectangles(e.DisplayRectangle, columnHeaderUIState, base.GridControl.RightToLeft == RightToLeft.Yes, 8, out textRectangle, out glyphRectangle);
						if (this.IsFirstColumn())
						{
							// First visible column only: the text starts 20 pixels further right
							// when groups exist, otherwise 3 pixels.
							textRectangle.X += Conversions.ToInteger(Interaction.IIf(this.HasGroups(), 20, 3));
						}
						// For centred and right alignment, the text box is moved left by the arrow
						// width plus 2, which leaves space after the text for the arrow. With a
						// 9-pixel-wide arrow, the shift is 11 pixels.
						if (base.Alignment != ContentAlignment.TopLeft && base.Alignment != ContentAlignment.MiddleLeft && base.Alignment != ContentAlignment.BottomLeft)
						{
							textRectangle.X -= this.GetSortAscendingImage().Width + 2;
						}
						this.DrawHeaderText(e, textRectangle);
						Point location = this.GetTextLocation(e, textRectangle, glyphRectangle);
						this.DrawSortArrow(e.Graphics, columnHeaderUIState, location);
					}
				}
			}
		}

		/// <summary>
		/// Returns where the sort arrow goes, just after the text. textWidth is the measured string
		/// width capped at glyphRectangle.X minus the arrow width. y places the arrow's top at
		/// arrow height plus 8 pixels above the bottom of the text rectangle. Example with X=10,
		/// Width=100 and textWidth=40: left alignment gives x=52, right gives 112, and centre gives
		/// 10+(100+40)/2+2=82.
		/// </summary>
		protected Point GetTextLocation(GridPaintEventArgs e, Rectangle textRectangle, Rectangle glyphRectangle)
		{
			SizeF sizeF = e.Graphics.MeasureString(((AbstractCell)this).GetTextToPaint(), base.Font);
			int textWidth = (int)Math.Round((double)Math.Min(sizeF.Width, glyphRectangle.X - this.GetSortAscendingImage().Width));
			int y = textRectangle.Y + textRectangle.Height - this.GetSortAscendingImage().Height - 8;
			ContentAlignment alignment = base.Alignment;
			// All nine ContentAlignment values are handled below; the default of 0 only stands as
			// the initial value.
			int x = default(int);
			switch (alignment)
			{
			case ContentAlignment.TopLeft:
			case ContentAlignment.MiddleLeft:
			case ContentAlignment.BottomLeft:
				x = textRectangle.X + textWidth + 2;
				break;
			case ContentAlignment.TopRight:
			case ContentAlignment.MiddleRight:
			case ContentAlignment.BottomRight:
				x = textRectangle.X + textRectangle.Width + 2;
				break;
			case ContentAlignment.TopCenter:
			case ContentAlignment.MiddleCenter:
			case ContentAlignment.BottomCenter:
				x = (int)Math.Round(checked((double)textRectangle.X + ((double)textRectangle.Width + (double)textWidth) / 2.0 + 2.0));
				break;
			}
			return new Point(x, y);
		}

		/// <summary>
		/// Draws a one-pixel RGB(229,229,229) line along the last pixel row of bounds. For the
		/// first visible column, the start moves right by the indent plus 4, giving 24 pixels with
		/// groups or 7 without. The pen is disposed in finally even if drawing throws.
		/// </summary>
		protected void DrawBottomBorder(Graphics graphics, Rectangle bounds)
		{
			Color color = Color.FromArgb(229, 229, 229);
			Point point = new Point(bounds.X, bounds.Y + bounds.Height - 1);
			checked
			{
				Point pt = new Point(bounds.X + bounds.Width - 1, bounds.Y + bounds.Height - 1);
				if (this.IsFirstColumn())
				{
					point.X += Conversions.ToInteger(Interaction.IIf(this.HasGroups(), 20, 3)) + 4;
				}
				Pen pen = new Pen(color);
				try
				{
					graphics.DrawLine(pen, point, pt);
				}
				finally
				{
					IDisposable disposable = pen;
					disposable.Dispose();
				}
			}
		}

		/// <summary>
		/// The descending image is drawn one pixel lower than the ascending one. GetHeaderUIState
		/// adds at most one of the two sort flags, so for a state built there at most one image is
		/// drawn.
		/// </summary>
		protected void DrawSortArrow(Graphics graphics, ColumnHeaderUIState state, Point location)
		{
			if (state.IsSortDescending)
			{
				graphics.DrawImage(this.GetSortDescendingImage(), new Rectangle(location.X, checked(location.Y + 1), this.GetSortDescendingImage().Width, this.GetSortDescendingImage().Height));
			}
			if (state.IsSortAscending)
			{
				graphics.DrawImage(this.GetSortAscendingImage(), new Rectangle(location.X, location.Y, this.GetSortDescendingImage().Width, this.GetSortDescendingImage().Height));
			}
		}

		/// <summary>
		/// Draws the text with the cell's fore colour and string format; the brush and the
		/// StringFormat are each disposed in a finally block.
		/// </summary>
		protected void DrawHeaderText(GridPaintEventArgs e, Rectangle bounds)
		{
			string textToPaint = ((AbstractCell)this).GetTextToPaint();
			Brush brush = new SolidBrush(((AbstractCell)this).GetForeColorToPaint());
			try
			{
				StringFormat stringFormatToPaint = ((AbstractCell)this).GetStringFormatToPaint();
				try
				{
					checked
					{
						e.Graphics.DrawString(textToPaint, base.Font, brush, bounds, stringFormatToPaint);
					}
				}
				finally
				{
					if (stringFormatToPaint != null)
					{
						((IDisposable)stringFormatToPaint).Dispose();
					}
				}
			}
			finally
			{
				if (brush != null)
				{
					((IDisposable)brush).Dispose();
				}
			}
		}

		/// <summary>
		/// Builds the header's visual state as a bit mask made of a position flag, a sort flag, a
		/// text-side flag and a pressed or hot flag. Position is the 1-based Index among all
		/// columns. Example with 5 columns: Index 0 gives First (or Alone if it is the only
		/// column), Index 4 gives Last, and middle columns get no position flag. Arithmetic runs in
		/// a checked block, so overflow throws.
		/// </summary>
		internal static ColumnHeaderUIState GetHeaderUIState(bool printing, Rectangle screenBounds, Column column, ContentAlignment alignment, bool hotTracking, bool pressed)
		{
			checked
			{
				int state = 0;
				if (column != null)
				{
					int position = column.Index + 1;
					DetailGrid parentGrid = column.ParentGrid;
					if (position == 1)
					{
						if (((ListBase)parentGrid.Columns).Count == 1)
						{
							state |= ColumnHeaderUIState.Alone;
						}
						else
						{
							state |= ColumnHeaderUIState.First;
						}
					}
					else
					{
						int count = ((ListBase)parentGrid.Columns).Count;
						if (position == count)
						{
							state |= ColumnHeaderUIState.Last;
						}
						else if (column.Index + 1 >= count)
						{
							state |= ColumnHeaderUIState.Alone;
						}
					}
					switch (column.SortDirection)
					{
					case SortDirection.Ascending:
						state |= ColumnHeaderUIState.SortAscending;
						break;
					case SortDirection.Descending:
						state |= ColumnHeaderUIState.SortDescending;
						break;
					}
					// The text-side flag is set only for a sorted column: right alignments give
					// TextRight, and every other alignment gives TextLeft.
					if (column.SortDirection != SortDirection.None)
					{
						if (alignment == ContentAlignment.BottomRight || alignment == ContentAlignment.MiddleRight || alignment == ContentAlignment.TopRight)
						{
							state |= ColumnHeaderUIState.TextRight;
						}
						else
						{
							state |= ColumnHeaderUIState.TextLeft;
						}
					}
				}
				// Mouse feedback is skipped when printing. Down needs the left button held and the
				// cell pressed or captured. Hot needs hot tracking, no button held, and the cursor
				// inside the cell's screen bounds.
				if (!printing)
				{
					if (Control.MouseButtons == MouseButtons.Left && pressed)
					{
						state |= ColumnHeaderUIState.Down;
					}
					else if (hotTracking && Control.MouseButtons == MouseButtons.None && screenBounds.Contains(Cursor.Position))
					{
						state |= ColumnHeaderUIState.Hot;
					}
				}
				return new ColumnHeaderUIState(state);
			}
		}
	}
}
