/*
 * Wraps a version row that holds a file name and a version string. It either wraps an existing
 * row, refusing null, or builds a row in a new dataset of its own, which LayoutStore.SetVersion
 * merges into the store.
 */
using System;
using System.Data;
using App.Resources;

namespace App.Grid
{
	public class LayoutVersion
	{

		private StoreDataSet.VersionRow lVersion;

		internal StoreDataSet DataSet
		{
			get
			{
				return (StoreDataSet)this.lVersion.Table.DataSet;
			}
		}

		public LayoutVersion(StoreDataSet.VersionRow aVersion )
		{

			if (aVersion == null)
			{
				throw (new System.ArgumentNullException(StringTable.VersionRowParamName()));
			}
			lVersion = aVersion;
		}
		/// <summary>
		/// The text is parsed by System.Version, so text such as 1.2.3 is accepted and malformed
		/// text throws before any row is built.
		/// </summary>
		public LayoutVersion(string FileName, string Version)
			:this(FileName,new Version(Version))
		{
		}

		public LayoutVersion(string FileName, Version aVersion)
		{
			StoreDataSet myDataset = new StoreDataSet();
			this.lVersion = myDataset.Codes.NewVersionRow();
			this.lVersion.SetName(FileName);
			this.lVersion.SetVersion(aVersion.ToString());
			myDataset.Codes.AddVersionRow(this.lVersion);
		}
		/// <summary>
		/// Имя файла xml
		/// </summary>
		public string Name
		{
			get
			{
				return this.lVersion.GetName();
			}
		}

		/// <summary>
		/// Версия файла xml
		/// </summary>
		public Version Version
		{
			get
			{
				// An empty stored string reads as version 0.0 instead of failing to parse.
				if (this.lVersion.GetVersion().Length == 0)
				{
					return new Version();
				}

				return new Version(this.lVersion.GetVersion());
			}
		}
	}
}
