/*
 * Cell viewer that, on data rows only, draws the image from the overridable GetCellImage at the
 * cell's left edge and then text 18 pixels in, through the inherited DrawCellValue with a resource
 * default text.
 */
using System.Drawing;
using System.Runtime.InteropServices;
using Dialogs2;
using Xceed.Grid;
using Microsoft.VisualBasic;

namespace App.GridRules
{
    [ComVisible(true)]
    public class ImageCell : TextCellViewer
    {
        public ImageCell()
        {
        }

        protected virtual Image GetCellImage(Cell cell)
        {
            return null;
        }

        protected override void PaintCellContent(GridPaintEventArgs e, Cell cell)
        {
            if (!(cell.ParentRow is DataRow))
                return;

            var image = GetCellImage(cell);

            if (image != null)
            {
                // The image is centred vertically, then raised one pixel: cell height 20 and image
                // height 16 give y = (20 - 16) / 2 - 1 = 1.
                e.Graphics.DrawImage(image, 0, checked((e.ClientRectangle.Height - image.Height) / 2 - 1));
            }

            DrawCellValue(e, cell, 18, HorizontalAlignment.Left, 0, false, App.Resources.StringTable.DefaultCellText());
        }
    }
}
