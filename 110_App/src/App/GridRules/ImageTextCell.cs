/*
 * Cell viewer that draws a cell's formatted value with an image placed just after the end of the
 * text, on data rows only. PaintCellContent hands data rows to DrawCellValueWithImage, which
 * formats the value, measures it, asks the overridable GetCellImage for an image and draws both.
 * The base GetCellImage returns null, so a subclass has to override it for any image to appear.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using Xceed.Grid;

namespace App.GridRules
{
    [ComVisible(true)]
    public class ImageTextCell : Dialogs2.TextCellViewer
    {
        public ImageTextCell()
        {
        }

        /// <summary>
        /// Subclasses override this to choose an image per cell; null means text only.
        /// </summary>
        protected virtual Image GetCellImage(Cell cell)
        {
            return null;
        }

        protected override void PaintCellContent(GridPaintEventArgs e, Cell cell)
        {
            if (cell.ParentRow is DataRow)
            {
                DrawCellValueWithImage(e, cell, 18);
            }
        }

        protected void DrawCellValueWithImage(GridPaintEventArgs e, Cell cell, int left, HorizontalAlignment alignment = HorizontalAlignment.Left)
        {
            // A null value draws nothing, neither text nor image; DateTime and decimal values are
            // formatted with the cell's FormatSpecifier, other values use ToString.
            if (cell.Value != null)
            {
                string text = cell.Value.ToString();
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
                SizeF sizeF = e.Graphics.MeasureString(text, cell.Font);
                Image image = GetCellImage(cell);
                if (image != null)
                {
                    // The image starts 4 pixels after the measured text width and is scaled to 13
                    // by 11; x counts from the cell's left edge, so it trails the text when the
                    // text is left aligned. The y value centres the image's own height: cell 20,
                    // image 16 gives y = 2.
                    e.Graphics.DrawImage(image, sizeF.Width + 4f, checked((e.ClientRectangle.Height - image.Height) / 2), 13f, 11f);
                }
                // The text box spans the full cell width and is centred vertically: cell height 20
                // and text height 13.6, rounded to 14, give y = 3.
                Rectangle rectangle = new Rectangle(0, checked((int)((e.ClientRectangle.Height - (long)Math.Round(sizeF.Height)) / 2)), e.ClientRectangle.Width, checked((int)Math.Round(sizeF.Height)));
                Row parentRow = cell.ParentRow;

                using (Brush brush = new SolidBrush(cell.ForeColor))
                {
                    StringFormat stringFormat;
                    using (stringFormat = parentRow.GetStringFormatToPaint())
                    {
                        if (!global::Microsoft.VisualBasic.Information.IsNothing(alignment))
                        {
                            // Left keeps whatever alignment the row's string format already has;
                            // only Center and Right change it.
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
