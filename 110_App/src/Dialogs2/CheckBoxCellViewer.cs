/*
 * Cell viewer that draws a centred checked or unchecked icon for boolean cell values. Both icons
 * are loaded once in the constructor and reused for every paint, and the checked icon's size also
 * serves as the fitted size.
 */
using System.Drawing;
using System.Runtime.InteropServices;
using Xceed.Grid;

namespace Dialogs2
{
    [ComVisible(true)]
    public class CheckBoxCellViewer : ICellViewer
    {

        private Image checkedImage;
        private Image uncheckedImage;
        public CheckBoxCellViewer()
        {
            checkedImage = null;
            uncheckedImage = null;
            checkedImage = ImageResources.LoadIcon(App.Resources.StringTable.CheckboxCheckedIconName());
            uncheckedImage = ImageResources.LoadIcon(App.Resources.StringTable.CheckboxUncheckedIconName());
        }

        /// <summary>
        /// Both fitted sizes use only the checked icon's dimensions, whatever the cell holds.
        /// </summary>
        public int GetFittedHeight(Cell cell, AutoHeightMode mode)
        {
            return checkedImage.Height;
        }

        public int GetFittedWidth(Cell cell)
        {
            return checkedImage.Width;
        }

        public bool PaintCellValue(GridPaintEventArgs e, Cell cell)
        {
            bool result;
            // Non-boolean values draw nothing and return false; boolean values draw exactly one
            // icon and return true.
            if (cell.Value is bool)
            {
                if (global::Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(cell.Value))
                {
                    Graphics graphics = e.Graphics;
                    Image image = this.checkedImage;
                    Rectangle clientRectangle = e.ClientRectangle;
                    // Centred by integer division: cell width 60 and icon width 16 give x = 22; y
                    // follows the same rule with the heights.
                    int x = checked(clientRectangle.Width - this.checkedImage.Width) / 2;
                    clientRectangle = e.ClientRectangle;

                    graphics.DrawImage(image, x, checked(clientRectangle.Height - this.checkedImage.Height) / 2);
                }
                else
                {
                    Graphics graphics2 = e.Graphics;
                    Image image2 = this.uncheckedImage;
                    Rectangle clientRectangle = e.ClientRectangle;
                    int x2 = checked(clientRectangle.Width - this.uncheckedImage.Width) / 2;
                    clientRectangle = e.ClientRectangle;

                    graphics2.DrawImage(image2, x2, checked(clientRectangle.Height - this.uncheckedImage.Height) / 2);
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
