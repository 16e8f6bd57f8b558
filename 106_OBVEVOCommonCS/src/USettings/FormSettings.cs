/*
 * Wraps one row of the form-settings table that stores a window's size, position and state. Save
 * copies those values from a live Form into the row; the numeric getters read 0 for unset columns,
 * and WindowState is kept as the enum's integer value.
 */
using System;
using System.Windows.Forms;

namespace OBVEVO.Common.CS.USettings
{
	public class FormSettings
	{
		private DSSettings.DFormSettingsRow dataRow;

		public String Name
		{
			get
			{
				return this.dataRow.name;
			}
		}

		public String User
		{
			get
			{
				return this.dataRow.user;
			}
		}

		public int Height
		{
			get
			{
				if (!this.dataRow.IsheighNull())
					return this.dataRow.heigh;
				return 0;
			}
			set
			{
				this.dataRow.heigh = value;
			}
		}

		public int Width
		{
			get
			{
				if (!this.dataRow.IswidthNull())
					return this.dataRow.width;
				return 0;
			}
			set
			{
				this.dataRow.width = value;
			}
		}

		public int XPos
		{
			get
			{
				if (!this.dataRow.IsxposNull())
					return this.dataRow.xpos;
				return 0;
			}
			set
			{
				this.dataRow.xpos = value;
			}
		}

		public int YPos
		{
			get
			{
				if (!this.dataRow.IsyposNull())
					return this.dataRow.ypos;
				return 0;
			}
			set
			{
				this.dataRow.ypos = value;
			}
		}

		public FormWindowState WindowState
		{
			get
			{
				// The row keeps the enum as its int value, and the setter below stores it the same
				// way.
				return (FormWindowState) this.dataRow.state;
			}
			set
			{
				this.dataRow.state = (int) value;
			}
		}

		internal void Remove()
		{
			this.dataRow.Table.Rows.Remove(this.dataRow);
		}

		internal FormSettings(DSSettings.DFormSettingsRow row)
		{
			this.dataRow = row;
		}

		/// <summary>
		/// Each value goes through its property setter into the row, changing it only in memory.
		/// </summary>
		public void Save(Form form)
		{
			this.Height = form.Height;
			this.Width = form.Width;
			this.XPos = form.Location.X;
			this.YPos = form.Location.Y;
			this.WindowState = form.WindowState;
		}
	}
}
