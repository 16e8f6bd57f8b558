/*
 * Wraps the product-info row holding a name and a version string. The row constructor wraps a
 * stored row, while the name and version constructors build a row in a new private dataset, which
 * UserSettings.AddProductInfo merges through DS.
 */
using System;

namespace OBVEVO.Common.CS.USettings
{
	public class ProductInfoSetting
	{
		private DSSettings.DProductInfoRow dataRow;

		internal DSSettings DS
		{
			get
			{
				return (DSSettings) this.dataRow.Table.DataSet;
			}
		}

		public ProductInfoSetting(DSSettings.DProductInfoRow row)
		{
			if(row == null) throw new ArgumentNullException("row");
			this.dataRow = row;
		}

		public ProductInfoSetting(String name, String version) : this(name, new Version(version))
		{}

		public ProductInfoSetting(String name, Version version)
		{
			DSSettings ds = new DSSettings();
			this.dataRow = ds.DProductInfo.NewDProductInfoRow();
			this.dataRow.name = name;
			this.dataRow.version = version.ToString();

			ds.DProductInfo.AddDProductInfoRow(this.dataRow);
		}

		public String Name
		{
			get
			{
				return this.dataRow.name;
			}
		}

		public Version Version
		{
			get
			{
				// An empty stored string yields an empty Version (0.0) instead of going to the
				// Version parser.
				if(this.dataRow.version.Length == 0) return new Version();
				return new Version(this.dataRow.version);
			}
		}
	}
}
