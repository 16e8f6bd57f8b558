/*
 * Fills a SmartUI drop-down with one item per AddressContact, labelled by its Type and tagged with
 * the contact. A click goes to the supplied handler or, when there is none, copies the item's text
 * into the link label.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using Xceed.SmartUI;
using Xceed.SmartUI.Controls.MenuBar;

namespace GALRIRIX.PrintEnvelope
{
	public class MenuHelper
	{
		protected IList actions;
		protected LinkLabel lnkAddress;
		protected SmartItemClickEventHandler handler;

		public MenuHelper(IList actions , LinkLabel lnkAddress)
		{
			this.lnkAddress = lnkAddress;
			this.actions = actions;
		}

		public MenuHelper(IList actions , LinkLabel lnkAddress, SmartItemClickEventHandler handler)
		{
			this.handler = handler;
			this.lnkAddress = lnkAddress;
			this.actions = actions;
		}

		protected void _PopulateMenuItem(SmartItem dropDownMenu, IList actions)
		{
			Xceed.SmartUI.Controls.MenuBar.MenuItem menuItem=null;
			foreach(AddressContact action in actions)
			{
				// A contact without an address or an index gets no item.
				if(action.Address != null && action.Index != null)
				{
					menuItem = new Xceed.SmartUI.Controls.MenuBar.MenuItem(action.Type);
					menuItem.Tag = action;
					menuItem.Enabled = true;
					// The built-in menuItem_Click is used only when no handler was given to the
					// constructor.
					menuItem.Click += (handler!=null ? handler : new SmartItemClickEventHandler(menuItem_Click));
					dropDownMenu.Items.Add(menuItem);
				}
			}
		}

		private void menuItem_Click(object sender, SmartItemClickEventArgs e)
		{
			Xceed.SmartUI.Controls.MenuBar.MenuItem menuItem = sender as Xceed.SmartUI.Controls.MenuBar.MenuItem;
			lnkAddress.Text = "";
			lnkAddress.Text = menuItem.Text;
		}
	}
}
