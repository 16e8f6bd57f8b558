/*
 * Base dialog form, generic over an enum, that keeps parent and child checkbox groups consistent.
 * SyncChildren handles a parent change and SyncParent a child change; both consult
 * childrenByParent and end in OnCheckChanged. The selection lives in selectedValue and is exposed
 * as an Enum through GetDialogStyle, while the form's DialogResult is exposed through
 * IDialogResultHost.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using App.Dialogs2;

namespace App.Persistence
{
	public partial class CheckGroupForm<T0> : Form, IDialogResultHost where T0 : Enum
	{
		public CheckGroupForm()
		{
			this.childrenByParent = new Dictionary<CheckBox, CheckBox[]>();
		}

		public Enum GetDialogStyle()
		{
			return this.selectedValue;
		}

		protected virtual void SyncChildren(object sender, EventArgs e)
		{
			CheckBox checkBox = sender as CheckBox;
			bool flag = this.childrenByParent.ContainsKey(checkBox);
			if (flag)
			{
				CheckBox[] array = this.childrenByParent[checkBox];
				// Checking a parent whose children are all clear checks every child, and
				// unchecking a parent with any child checked clears them all. Once in sync,
				// neither condition holds, so repeated events change nothing.
				bool flag2 = array.All((CheckBox child) => !child.Checked) && checkBox.Checked;
				if (flag2)
				{
					foreach (CheckBox checkBox2 in array)
					{
						checkBox2.Checked = true;
					}
				}
				else
				{
					bool flag3 = array.Any((CheckBox child) => child.Checked) && !checkBox.Checked;
					if (flag3)
					{
						foreach (CheckBox checkBox2 in array)
						{
							checkBox2.Checked = false;
						}
					}
				}
			}
			this.OnCheckChanged(sender, e);
		}

		protected virtual void SyncParent(object sender, EventArgs e)
		{
			CheckBox checkBox = sender as CheckBox;
			// FirstOrDefault yields a pair with a null Key when the sender is in no group, which
			// is why the Key is checked below.
			KeyValuePair<CheckBox, CheckBox[]> keyValuePair = this.childrenByParent.FirstOrDefault((KeyValuePair<CheckBox, CheckBox[]> pair) => pair.Value.Contains(checkBox));
			bool flag = keyValuePair.Key != null;
			if (flag)
			{
				// Clearing the last checked child clears the parent, and checking a child of an
				// unchecked parent checks the parent.
				bool flag2 = keyValuePair.Value.All((CheckBox child) => !child.Checked);
				if (flag2)
				{
					keyValuePair.Key.Checked = false;
				}
				else
				{
					bool flag3 = !keyValuePair.Key.Checked && checkBox.Checked;
					if (flag3)
					{
						keyValuePair.Key.Checked = true;
					}
				}
			}
			this.OnCheckChanged(sender, e);
		}

		DialogResult IDialogResultHost.GetDialogResult()
		{
			return base.DialogResult;
		}

		void IDialogResultHost.SetDialogResult(DialogResult result)
		{
			base.DialogResult = result;
		}

		protected Dictionary<CheckBox, T0> valuesByCheckBox;

		protected Dictionary<CheckBox, CheckBox[]> childrenByParent;

		protected T0 selectedValue;
	}
}
