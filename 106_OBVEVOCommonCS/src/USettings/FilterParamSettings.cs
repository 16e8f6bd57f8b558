/*
 * Wraps one row of the filter-parameter table, exposing its filter key and two comparison values
 * through properties whose setters write straight into the row. New builds and inserts a row into
 * a given dataset, the constructor wraps an existing one, and Remove deletes it from its table.
 * Null columns read back as an empty string or 0.
 */
using System;


namespace OBVEVO.Common.CS.USettings
{
	public class FilterParamSettings
	{
		private DSSettings.DFilterParamSettingsRow dataRow;

		public String FilterKey
		{
			get
			{
				return dataRow.key_filter;
			}
			set
			{
				dataRow.key_filter = value;
			}
		}

		public String Id
		{
			get
			{
				return dataRow.id;
			}
		}

        public String ValueToCompare
        {
            get
            {

                if (!dataRow.IsValueToCompareNull())
                    return dataRow.ValueToCompare;
                else return "";
            }
            set
            {
                dataRow.ValueToCompare = value;
                
            }
        }
        public String Value2ToCompare
        {
            get
            {

                if (!dataRow.IsValue2ToCompareNull())
                    return dataRow.Value2ToCompare;
                else return "";
            }
            set
            {
                dataRow.Value2ToCompare = value;

            }
        }
        /// <summary>
        /// A null column reads as 0, so an unset variant and a stored 0 look the same to callers.
        /// </summary>
        public int CompareVariant
        {
            get
            {

                if (!dataRow.IsCompareVariantNull())
                    return dataRow.CompareVariant;
                else return 0;
            }
            set
            {
                dataRow.CompareVariant = value;

            }
        }

		internal void Remove()
		{
			dataRow.Table.Rows.Remove(dataRow);
		}

		internal FilterParamSettings(DSSettings.DFilterParamSettingsRow row)
		{
			dataRow = row;
		}

		/// <summary>
		/// The row is added to the table before it is wrapped, so Select queries on key_filter,
		/// such as those in FilterSettings, find it at once.
		/// </summary>
		internal static FilterParamSettings New(DSSettings ds, String paramId, String filterKey)
		{
			DSSettings.DFilterParamSettingsRow row = ds.DFilterParamSettings.NewDFilterParamSettingsRow();
			row.id = paramId;
			row.key_filter = filterKey;
			ds.DFilterParamSettings.AddDFilterParamSettingsRow(row);
			return new FilterParamSettings(row);
		}
	}
}
