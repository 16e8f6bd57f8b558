/*
 * Wraps one filter row and reaches its parameters, which are the parameter rows whose key_filter
 * equals this filter's key. FilterParams loads them once and caches them; AddFilterParamSettings
 * writes to both the table and the cache, while GetFilterParamSettings queries the table and wraps
 * a new object on each call. Remove deletes the parameters before the filter row.
 */
using System;
using System.Collections;
using System.Data;

namespace OBVEVO.Common.CS.USettings
{
	public class FilterSettings
	{
		private DSSettings.DFilterSettingsRow dataRow;

		private DSSettings.DFilterParamSettingsDataTable paramTable;

		private ArrayList filterParams;

		public String Key
		{
			get
			{
				return dataRow.key;
			}
		}

		public String Location
		{
			get
			{
				return dataRow.location;
			}
		}

		public String Name
		{
			get
			{
				return dataRow.name;
			}
		}

		public String User
		{
			get
			{
				return dataRow.user;
			}
		}

		internal void Remove()
		{
			foreach (FilterParamSettings param in this.FilterParams)
			{
				param.Remove();
			}
			dataRow.Table.Rows.Remove(dataRow);
		}

		internal FilterSettings(DSSettings.DFilterSettingsRow row)
		{
			this.dataRow = row;
			this.paramTable = ((DSSettings)row.Table.DataSet).DFilterParamSettings;
		}

		public ArrayList FilterParams
		{
			get
			{
				if (this.filterParams == null) this.LoadFilterParams();
				return this.filterParams;
			}
		}

		private void LoadFilterParams()
		{
			this.filterParams = new ArrayList();

			// Single quotes are doubled so the key stays one literal in the filter expression,
			// e.g. a'b becomes 'a''b'.
			DataRow[] rs = this.paramTable.Select("key_filter='" + this.Key.Replace("'", "''") + "'");
			if (rs == null) return;
			foreach (DSSettings.DFilterParamSettingsRow row in rs)
			{
				this.filterParams.Add(new FilterParamSettings(row));
			}
		}

		public FilterParamSettings AddFilterParamSettings(String name)
		{
			// Loading first makes the cache exist and already hold the stored rows before the new
			// one is appended.
			if (this.filterParams == null) this.LoadFilterParams();

			FilterParamSettings Cim = FilterParamSettings.New((DSSettings) dataRow.Table.DataSet, name, this.Key);
			filterParams.Add(Cim);
			return Cim;
		}

		public FilterParamSettings GetFilterParamSettings(String id)
		{
			DataRow[] rs = paramTable.Select("id='" + id.Replace("'", "''") + "' and key_filter='" + this.Key.Replace("'", "''") + "'");
			if (rs.Length > 0) return new FilterParamSettings(rs[0] as DSSettings.DFilterParamSettingsRow);

			return null;
		}
	}
}
