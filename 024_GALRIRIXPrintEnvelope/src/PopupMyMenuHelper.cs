/*
 * Shows the MyMenuHelper edit menu as a pop-up at a screen point, by default the cursor position,
 * on a flat SmartMenuBar.
 */
using System.Drawing;
using System.Windows.Forms;
using Xceed.SmartUI.Controls.MenuBar;

namespace GALRIRIX.PrintEnvelope
{
	public class PopupMyMenuHelper : MyMenuHelper
	{
		public PopupMyMenuHelper(Data[] actions , ToolBarButton btnEdit)
			: base(actions, btnEdit)
		{
		}
		public PopupMyMenuHelper(Data[] actions , ToolBarButton btnEdit, EditData delegateEditData)
			:base(actions, btnEdit, delegateEditData)
		{
		}

		public void ShowPopupMenu(Point point)
		{
			// With no data array, nothing is shown.
			if(actions==null)
				return;
			PopupMenuItem dropDownMenu = new PopupMenuItem();
			_PopulateMyMenuItem(dropDownMenu, actions);

			SmartMenuBar myMenu = new SmartMenuBar();
			myMenu.UIStyle = Xceed.SmartUI.UIStyle.UIStyle.Flat;
			myMenu.Items.Add(dropDownMenu);

			myMenu.Dock = DockStyle.None;
			
			Rectangle dropDownMenuRectangle = dropDownMenu.Bounds;
			// Placement matches PopupMenuHelper except for a 13 px left shift instead of 3.
			int shiftX = - dropDownMenuRectangle.Width
				- myMenu.Items.Margins.Left - 13;
			Rectangle dropDownMenuRectangle2 = dropDownMenu.Bounds;
			int shiftY = - dropDownMenuRectangle2.Height
				- myMenu.Items.Margins.Top - 3;

			point.Offset(shiftX, shiftY);
			myMenu.Location = point;
			// Makes the bar as wide as the edit button that the items were sized from.
			myMenu.SetBounds(point.X, point.Y, btnEdit.Rectangle.Width, myMenu.Height);
			
			
			if (dropDownMenu.HasDropDown)
				dropDownMenu.OpenDropDown();
		}
		public void ShowPopupMenu()
		{
			ShowPopupMenu(Cursor.Position);
		}
	}
}
