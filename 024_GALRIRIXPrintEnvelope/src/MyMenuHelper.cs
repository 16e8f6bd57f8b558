/*
 * Builds a drop-down of owner-painted items, one per Data record, each sized from the width of the
 * edit toolbar button. A click passes the item's Data to the EditData delegate if one was given.
 * Painting draws an edit icon next to a bold "To" line and a "From" line, each cut with an
 * ellipsis to fit.
 */
using System;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Xceed.SmartUI;
using Xceed.SmartUI.Controls.MenuBar;

namespace GALRIRIX.PrintEnvelope
{
	public class MyMenuHelper
	{
		public delegate void EditData(Data data);
		protected Data[] actions;
		protected ToolBarButton btnEdit;
		protected EditData delegateEditData;

		public MyMenuHelper(Data[] actions , ToolBarButton btnEdit)
		{
			this.btnEdit = btnEdit;
			this.actions = actions;
		}

		public MyMenuHelper(Data[] actions , ToolBarButton btnEdit, EditData delegateEditData)
		{
			this.delegateEditData = delegateEditData;
			this.btnEdit = btnEdit;
			this.actions = actions;
		}

		protected void _PopulateMyMenuItem(SmartItem dropDownMenu, Data[] actions)
		{
			MyMenuItem menuItem=null;
			foreach(Data action in actions)
			{
				menuItem = new MyMenuItem(btnEdit.Rectangle.Width);
				menuItem.Tag = action;
				menuItem.Enabled = true;
				menuItem.Click += new SmartItemClickEventHandler(myMenuItem_Click);
				menuItem.Paint += new SmartItemPaintEventHandler(myMenuItem_Paint);
				dropDownMenu.Items.Add(menuItem);
			}
		}

		private void myMenuItem_Click(object sender, SmartItemClickEventArgs e)
		{
			MyMenuItem menuItem = sender as MyMenuItem;
			Data data = menuItem.Tag as Data;
			// Without a delegate, a click does nothing.
			if(delegateEditData != null)
				delegateEditData.Invoke(data);
		}

		/// <summary>
		/// Text starts imgWidth (icon width + 8) from the left, with the name row at y 2 and the
		/// address row at half the item's ideal height. Example: a 16 px icon gives imgWidth 24, so
		/// a 200 px button leaves each line a 176 px cell.
		/// </summary>
		private void myMenuItem_Paint(object sender, SmartItemPaintEventArgs e)
		{
			MyMenuItem menuItem = sender as MyMenuItem;
			Graphics g = e.Graphics;
			Data data = menuItem.Tag as Data;
			Assembly assembly = GetType().Assembly;
			Stream st = assembly.GetManifestResourceStream("PrintEnvelope.edit.png");
			Image img = Image.FromStream(st);
			int imgWidth = img.Width+8;
			Rectangle rectName = new Rectangle(menuItem.DisplayRectangle.Left+imgWidth , 2 , btnEdit.Rectangle.Width, menuItem.Font.Height);
			Rectangle rectAddress = new Rectangle(menuItem.DisplayRectangle.Left+imgWidth , menuItem.IdealSize.Height/2 , btnEdit.Rectangle.Width, menuItem.Font.Height);

			string name = String.Format("Кому: {0}", data != null ? data.ToName : String.Empty);
			string address = String.Format("От кого: {0}", data != null ? data.FromName : String.Empty);

			name = PrepareLineToWidthCell(g, name, menuItem.Font, btnEdit.Rectangle.Width-imgWidth);
			address = PrepareLineToWidthCell(g, address, menuItem.Font, btnEdit.Rectangle.Width-imgWidth);

			g.DrawImage(img, new Point(4,0));
			g.DrawString(name, new Font(menuItem.Font, FontStyle.Bold), new SolidBrush(menuItem.ForeColor), rectName);
			g.DrawString(address, menuItem.Font, new SolidBrush(menuItem.ForeColor),  rectAddress);
		}

		/// <summary>
		/// A line wider than cellWidth - 3 loses its last three characters.
		/// PrepareSubLineToWidthCell then keeps cutting three more until the rest plus "…" fits.
		/// Example: a 20-character line that is too wide is tested as 17 characters plus "…", then
		/// 14, and so on.
		/// </summary>
		private string PrepareLineToWidthCell(Graphics g, string line, Font font, int cellWidth)
		{
			if(g.MeasureString(line, font).Width > cellWidth-3)
			{
				string prepareString = line.Substring(0, line.Length - 3);
				line = PrepareSubLineToWidthCell(g, prepareString, font, cellWidth);
			}
			return line;
		}

		private string PrepareSubLineToWidthCell(Graphics g, string line, Font font, int cellWidth)
		{
			string threePoints = "…";

			if(g.MeasureString(line + threePoints, font).Width > cellWidth-3)
			{
				string prepareString = line.Substring(0, line.Length - 3);
				return PrepareSubLineToWidthCell(g, prepareString, font, cellWidth);
			}
			else
				return line+threePoints;
		}
	}
}
