/*
 * Cell viewer that draws a centred check mark for true boolean values and nothing for false ones.
 * The icon is loaded on first use and cached in a field that sizing and painting share.
 */
using System.Drawing;
using System.Runtime.InteropServices;
using Xceed.Grid;

namespace Dialogs2
{
    [ComVisible(true)]
    public class CheckMarkCellViewer : ICellViewer
    {
        private Image checkMarkImage;

        public CheckMarkCellViewer()
        {
            checkMarkImage = null;
        }

        /// <summary>
        /// Loads the icon the first time it is needed and returns the cached image after that.
        /// </summary>
        private Image GetCheckMarkImage()
        {
            if (checkMarkImage == null)
            {
                checkMarkImage = ImageResources.LoadIcon(App.Resources.StringTable.CheckMarkIconName());
            }
            return checkMarkImage;
        }

        public int GetFittedHeight(Cell cell, AutoHeightMode mode)
        {
            return GetCheckMarkImage().Height;
        }

        public int GetFittedWidth(Cell cell)
        {
            return GetCheckMarkImage().Width;
        }

        public bool PaintCellValue(GridPaintEventArgs e, Cell cell)
        {
            bool result;
            // A false value still returns true after drawing nothing, while a non-boolean value
            // returns false.
            if (cell.Value is bool)
            {
                if (global::Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(cell.Value))
                {
                    Graphics graphics = e.Graphics;
                    Image image = GetCheckMarkImage();
                    Rectangle clientRectangle = e.ClientRectangle;
                    // Integer division centres the mark: cell width 25 and icon width 10 give x =
                    // 7; y uses the heights the same way.
                    int x = checked(clientRectangle.Width - GetCheckMarkImage().Width) / 2;
                    clientRectangle = e.ClientRectangle;
                    graphics.DrawImage(image, x, checked(clientRectangle.Height - GetCheckMarkImage().Height) / 2);
                }
                result = true;
            }
            else
            {
                result = false;
            }
            return result;
        }
    }
}
