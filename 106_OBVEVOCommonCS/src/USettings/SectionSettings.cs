/*
 * Wraps a section row that links a section to a filter and a grid by storing their keys. The
 * Filter and Grid getters resolve those keys through the UserSettings singleton on every read, so
 * they return fresh wrappers, or null when no row matches.
 */
using System;

namespace OBVEVO.Common.CS.USettings
{
	public class SectionSettings
	{
		private DSSettings.DSectionSettingsRow dataRow;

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

		public FilterSettings Filter
		{
			get
			{
				return UserSettings.Instance.GetFilterSettings(this.dataRow.Isfilter_keyNull()?"":this.dataRow.filter_key);
			}
			set
			{
				// Null clears the link by storing an empty key.
				if (value == null) 
				{
					this.dataRow.filter_key = "";
					return;
				}
				this.dataRow.filter_key = value.Key;
			}
		}

		public GridSettings Grid
		{
			get
			{
				return UserSettings.Instance.GetGridSettings(this.dataRow.Isgrid_keyNull()?"":this.dataRow.grid_key);
			}
			set
			{
				if (value == null) 
				{
					this.dataRow.grid_key = "";
					return;
				}
				this.dataRow.grid_key = value.Key;
			}
		}

		internal SectionSettings(DSSettings.DSectionSettingsRow row)
		{
			this.dataRow = row;
		}


		internal void Remove()
		{
			this.dataRow.Table.Rows.Remove(this.dataRow);
		}
	}
}
