// Stand-in for Xceed.SmartUI.Controls (see Others.cs): the popup menu item that GALRIRIX.PrintEnvelope opens
// at a point of the screen.
using System.Drawing;
using System.Windows.Forms;
using Xceed.SmartUI;

namespace Xceed.SmartUI.Controls.MenuBar
{
    /// <summary>A menu item whose sub-items open as a popup menu on request.</summary>
    public class PopupMenuItem : MenuItem
    {
        public PopupMenuItem() { }

        public PopupMenuItem(string text) : base(text) { }

        public bool HasDropDown => Items.Count > 0;

        /// <summary>Opens the sub-items under the item; an item of a control not on screen opens at the control's location.</summary>
        public void OpenDropDown()
        {
            var menu = new ContextMenuStrip();
            SmartMenu.Fill(menu.Items, Items);
            SmartControl owner = ParentSmartControl;
            if (owner != null && owner.IsHandleCreated && owner.Visible)
                menu.Show(owner, new Point(Bounds.Left, Bounds.Bottom));
            else
                menu.Show(owner != null ? owner.Location : Cursor.Position);
        }
    }
}
