/*
 * Shows the MenuHelper contact menu as a pop-up at a screen point, by default the cursor position,
 * on a flat SmartMenuBar that holds a single pop-up item.
 */
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Xceed.SmartUI.Controls.MenuBar;
using Xceed.SmartUI;

namespace GALRIRIX.PrintEnvelope
{
	public class PopupMenuHelper : MenuHelper
	{
		public PopupMenuHelper(IList actions , LinkLabel lnkAddress)
			: base(actions, lnkAddress)
		{
		}

		public PopupMenuHelper(IList actions , LinkLabel lnkAddress, SmartItemClickEventHandler handler)
			:base(actions, lnkAddress, handler)
		{
		}

		public void ShowPopupMenu(Point point)
		{
			// With no contact list, nothing is shown.
			if(actions==null)
				return;
			PopupMenuItem dropDownMenu = new PopupMenuItem();
			_PopulateMenuItem(dropDownMenu, actions);

			SmartMenuBar myMenu = new SmartMenuBar();
			myMenu.UIStyle = Xceed.SmartUI.UIStyle.UIStyle.Flat;
			myMenu.Items.Add(dropDownMenu);

			myMenu.Dock = DockStyle.None;
			
			Rectangle dropDownMenuRectangle = dropDownMenu.Bounds;
			// Shifts the point left by the item's width plus the left margin plus 3, and up by its
			// height plus the top margin plus 3, so the bar sits above and to the left of the
			// point.
			int shiftX = - dropDownMenuRectangle.Width
				- myMenu.Items.Margins.Left - 3;
			Rectangle dropDownMenuRectangle2 = dropDownMenu.Bounds;
			int shiftY = - dropDownMenuRectangle2.Height
				- myMenu.Items.Margins.Top - 3;
			point.Offset(shiftX, shiftY);
			
			myMenu.Location = point;
			if (dropDownMenu.HasDropDown)
				dropDownMenu.OpenDropDown();
		}
		public void ShowPopupMenu()
		{
			ShowPopupMenu(Cursor.Position);
		}
	}
}
