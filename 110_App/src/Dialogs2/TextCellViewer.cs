/*
 * Base cell viewer that draws a cell's value as one line of text, centred vertically, with a
 * 3-pixel indent in the first visible column. PaintCellValue calls the overridable
 * PaintCellContent, which, like PaintCellText, chooses the indent and passes everything to
 * DrawCellValue; subclasses override PaintCellContent to add images or other content.
 * DrawCellValue formats the value, measures it and draws it in the cell's colour and font.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using Xceed.Grid;

namespace Dialogs2
{
    [ComVisible(true)]
    public class TextCellViewer : ICellViewer
    {

        public TextCellViewer()
        {
        }

        protected bool IsFirstColumn(Cell cell)
        {
            return cell.ParentColumn.VisibleIndex == 0;
        }

        /// <summary>
        /// Reports 1 for every cell, whatever its content; GetFittedWidth does the same.
        /// </summary>
        public int GetFittedHeight(Cell cell, AutoHeightMode mode)
        {
            return 1;
        }

        public int GetFittedWidth(Cell cell)
        {
            return 1;
        }

        public virtual bool PaintCellValue(GridPaintEventArgs e, Cell cell)
        {
            PaintCellContent(e, cell);
            return true;
        }

        protected virtual void PaintCellContent(GridPaintEventArgs e, Cell cell)
        {
            // The first visible column gets left 3, every other column 0.
            int left = global::Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(Microsoft.VisualBasic.Interaction.IIf(IsFirstColumn(cell), 3, 0));
            DrawCellValue(e, cell, left, HorizontalAlignment.Left, 0, false, App.Resources.StringTable.DefaultCellText());
        }

        /// <summary>
        /// Same indent rule as PaintCellContent, but draws the caller's text instead of the
        /// resource default.
        /// </summary>
        protected virtual void PaintCellText(GridPaintEventArgs e, Cell cell, string text)
        {
            int left = global::Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(Microsoft.VisualBasic.Interaction.IIf(IsFirstColumn(cell), 3, 0));
            DrawCellValue(e, cell, left, HorizontalAlignment.Left, 0, false, text);
        }

        protected void DrawCellValue(GridPaintEventArgs e, Cell cell, int left, HorizontalAlignment alignment = HorizontalAlignment.Left, int rightMargin = 0, bool flag = false, string overrideText = "")
        {
            // Nothing is drawn when the value is null, even when overrideText is set.
            if (cell.Value != null)
            {
                string text = cell.Value.ToString();
                // A non-empty overrideText replaces the value's ToString text, but DateTime,
                // decimal and double values are formatted again below with the cell's
                // FormatSpecifier, which then wins over the override.
                if (!string.IsNullOrEmpty(overrideText))
                {
                    text = overrideText;
                }
                if (cell.Value is DateTime)
                {
                    DateTime t = global::Microsoft.VisualBasic.CompilerServices.Conversions.ToDate(cell.Value);
                    text = t.ToString(cell.FormatSpecifier);
                }
                if (cell.Value is DateTime)
                {
                    DateTime t2 = global::Microsoft.VisualBasic.CompilerServices.Conversions.ToDate(cell.Value);
                    text = t2.ToString(cell.FormatSpecifier);
                }
                if (cell.Value is decimal)
                {
                    decimal value = global::Microsoft.VisualBasic.CompilerServices.Conversions.ToDecimal(cell.Value);
                    text = value.ToString(cell.FormatSpecifier);
                }
                if (cell.Value is double)
                {
                    double value2 = global::Microsoft.VisualBasic.CompilerServices.Conversions.ToDouble(cell.Value);
                    text = value2.ToString(cell.FormatSpecifier);
                }
                SizeF sizeF = e.Graphics.MeasureString(text, cell.Font);
                // The text box runs from left to the cell width minus left and rightMargin,
                // centred vertically: cell height 20 and text height 13.4, rounded to 13, give y =
                // (20 - 13) / 2 = 3 with integer division. Checked arithmetic throws
                // OverflowException instead of wrapping.
                Rectangle rectangle = checked(new Rectangle(left, checked((int)((e.ClientRectangle.Height - (long)Math.Round(sizeF.Height)) / 2)), e.ClientRectangle.Width - left - rightMargin, (int)Math.Round(sizeF.Height)));
                Row parentRow = cell.ParentRow;

                using (Brush brush = new SolidBrush(cell.ForeColor))
                {
                    StringFormat stringFormat;
                    using (stringFormat = parentRow.GetStringFormatToPaint())
                    {
                        // Left keeps the alignment already in the row's string format; only Center
                        // and Right change it.
                        if (!global::Microsoft.VisualBasic.Information.IsNothing(alignment))
                        {
                            switch (alignment)
                            {
                                case HorizontalAlignment.Center:
                                    stringFormat.Alignment = StringAlignment.Center;
                                    break;
                                case HorizontalAlignment.Right:
                                    stringFormat.Alignment = StringAlignment.Far;
                                    break;
                            }
                        }
                        e.Graphics.DrawString(text, cell.Font, brush, rectangle, stringFormat);
                        return;
                    }
                }
            }
        }

    }
}
