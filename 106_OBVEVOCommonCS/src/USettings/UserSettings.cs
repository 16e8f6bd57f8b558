/*
 * Keeps all settings in one DSSettings dataset mirrored to an XML file at DefPath/DefFileName,
 * usually reached through the lazily created Instance. Loading first converts an older file
 * layout, then writes a file when none exists and replaces an unreadable one. Getters find rows by
 * key and wrap them in settings objects whose setters write into the dataset; Save writes it out,
 * copies a backup and reloads. Keys are dot-joined: grid.user.name for grids, name.user or
 * location.user for the rest.
 */
using System;
using System.Collections;
using System.Data;
using System.IO;
using System.Text;
using log4net;
using OBVEVO.Common.CS;

namespace OBVEVO.Common.CS.USettings
{
	public class UserSettings
	{
		private static ILog log = LogManager.GetLogger(typeof(UserSettings));
		private static UserSettings instance = null;

		/// <summary>
		/// The static path and user fields must be set before first access, because the constructor
		/// loads the file at once.
		/// </summary>
		public static UserSettings Instance
		{
			get
			{
				if (instance == null)
					instance = new UserSettings();

				return instance;
			}
		}

		public static String DefPath = ".";
		public static String DefFileName = "settings.xml";

		public static String DefOldSettingsPrefix = ".old";
		public static String DefBakSettingsPrefix = ".bak";
		/// <summary>
		/// Passed to the converter; each old grid entry is copied once per user listed.
		/// </summary>
		public static ArrayList DefUsers = new ArrayList();
		public String FullPath
		{
			get
			{
				return System.IO.Path.Combine(DefPath, DefFileName);
			}
		}

		private DSSettings settings;

		public UserSettings()
		{
			this.settings = new DSSettings();
			this.InitFile();
		}

		public void Reload()
		{
			this.settings.Dispose();
			this.InitFile();
		}

		/// <summary>
		/// The directory must exist before the converter or SaveNew writes, and conversion runs
		/// before the read so the reader sees the dataset layout.
		/// </summary>
		private void InitFile()
		{

			String path = System.IO.Path.GetDirectoryName(this.FullPath);
			if(!Directory.Exists(path))
				Directory.CreateDirectory(path);
					
			USConvert.XmlToDataSet(this.FullPath, UserSettings.DefOldSettingsPrefix, (String[])UserSettings.DefUsers.ToArray(typeof(String)));
			
			if (!File.Exists(this.FullPath))
			{
				// Writes the in-memory dataset so the read below has a file to open.
				this.SaveNew();
			}
			this.settings = new DSSettings();
			try
			{
				Encoding encoding = Encoding.Default;
				using ( StreamReader streamReader = new StreamReader(this.FullPath, encoding))
				{					
					this.settings.ReadXml(streamReader, XmlReadMode.IgnoreSchema);				
				}
			}
			catch (Exception ex)
			{
				// The unreadable file is kept as .err, replaced by a file written from the
				// in-memory dataset, and loading starts over.
				log.Error(ex.Message, ex);
				if (File.Exists(this.FullPath + ".err"))
					File.Delete(this.FullPath + ".err");
				File.Copy(this.FullPath, this.FullPath + ".err");
				File.Delete(this.FullPath);
				AlertCS.Warning(null, "Произошла ошибка при чтении настроек разделов.\nБудут использованы предопределенные настройки.");
				this.SaveNew();
				this.InitFile();
			}
		}

		private void SaveNew()
		{
			Encoding encoding = Encoding.Default;
			using (StreamWriter streamWriter = new StreamWriter(this.FullPath, false, encoding))
			{
				this.settings.WriteXml(streamWriter, XmlWriteMode.IgnoreSchema);
			}
		}

		/// <summary>
		/// A failed AcceptChanges is only logged and the write still happens; the .bak copy
		/// overwrites any earlier one. The closing Reload builds a new dataset, so wrappers fetched
		/// before Save still point at rows of the old one.
		/// </summary>
		public void Save()
		{
			try
			{
				this.settings.AcceptChanges();
			}
			catch (Exception ex)
			{
				log.Error(ex);
			}

			Encoding encoding = Encoding.Default;
			using (StreamWriter streamWriter = new StreamWriter(this.FullPath, false, encoding))
			{
				this.settings.WriteXml(streamWriter, XmlWriteMode.IgnoreSchema);
			}
			try
			{
				File.Copy(this.FullPath, this.FullPath+UserSettings.DefBakSettingsPrefix, true);
			}
			catch (Exception ex)
			{
				log.Error(ex);
			}
			this.Reload();
		}

		/// <summary>
		/// Rereads the file, dropping changes not yet saved.
		/// </summary>
		public void RoolBack()
		{
			this.InitFile();
		}

		public GridSettings GetGridSettings(String key)
		{
			DSSettings.DGridSettingsRow row = this.settings.DGridSettings.FindBykey(key);
			if (row != null)
				return new GridSettings(row);
		
			return null;
		}

		public GridSettings GetGridSettings(String grid, String user, String name)
		{
			return this.GetGridSettings(grid + "." + user + "." + name);
		}

		public GridSettings NewGridSettings(String grid, String user, String name, bool isDefault)
		{
			DSSettings.DGridSettingsRow row = this.settings.DGridSettings.NewDGridSettingsRow();
			row.key = grid + "." + user + "." + name;
			row.user = user;
			row.name = name;
			row.grid = grid;
			row.isDefault = isDefault;
			this.settings.DGridSettings.AddDGridSettingsRow(row);
			return new GridSettings(row);
		}

		/// <summary>
		/// Merges the dataset behind gs, such as one made by the public GridSettings constructor or
		/// Clone, so its grid and column rows join the shared settings.
		/// </summary>
		public void SafeAddGridSettings(GridSettings gs)
		{
			this.settings.Merge(gs.DS);
		}

		/// <summary>
		/// Matches the key prefix grid.user., so every layout of that grid for that user is found;
		/// userOnly drops default ones, and otherwise defaults are sorted first.
		/// </summary>
		public ArrayList GetUserGridSettings(String grid, String user, bool userOnly)
		{
			ArrayList rl = new ArrayList();
			foreach (DSSettings.DGridSettingsRow row in this.settings.DGridSettings)
			{
				if (userOnly)
				{
					if (row.key.StartsWith(grid + "." + user + ".") && !row.isDefault)
						rl.Add(new GridSettings(row));
				}
				else
				{
					if (row.key.StartsWith(grid + "." + user + "."))
						rl.Add(new GridSettings(row));
				}
			}

			// ArrayList.Sort is unstable, so only the default-first split is certain, not the
			// order within each part.
			if (!userOnly)
				rl.Sort(new SortDefaults());

			return rl;
		}

		/// <summary>
		/// True as soon as one non-default layout exists for that grid and user.
		/// </summary>
		public bool UseUserSettings(String grid, String user)
		{
			foreach (DSSettings.DGridSettingsRow row in this.settings.DGridSettings)
			{
				if (row.key.StartsWith(grid + "." + user + ".") && !row.isDefault)
					return true;
			}

			return false;
		}

		public void DeleteGridSettings(String key)
		{
			GridSettings gs = this.GetGridSettings(key);
			if (gs != null)
				gs.Remove();
		}

		public IList GetUserGridSettingsNames(String grid, String user)
		{
			ArrayList rl = new ArrayList();
			foreach (GridSettings gs in UserSettings.Instance.GetUserGridSettings(grid, user, false))
			{
				rl.Add(gs.Name);
			}
			return rl;
		}

		public IList GetAllGridSettings()
		{
			ArrayList rl = new ArrayList();
			foreach (DSSettings.DGridSettingsRow row in this.settings.DGridSettings)
			{
				rl.Add(new GridSettings(row));
			}

			rl.Sort(new SortDefaults());
			return rl;
		}


		public FormSettings GetFormSettings(String name, String user)
		{
			DSSettings.DFormSettingsRow row = this.settings.DFormSettings.FindBykey(name + "." + user);
			if (row != null)
				return new FormSettings(row);
			return null;
		}

		/// <summary>
		/// When no row exists, an empty one keyed name.user is added so the caller always gets a
		/// wrapper.
		/// </summary>
		public FormSettings GetSafeFormSettings(String name, String user)
		{
			FormSettings fs = this.GetFormSettings(name, user);
			if (fs != null)
				return fs;

			DSSettings.DFormSettingsRow row = this.settings.DFormSettings.NewDFormSettingsRow();
			row.key = name + "." + user;
			row.user = user;
			row.name = name;
			this.settings.DFormSettings.AddDFormSettingsRow(row);
			return new FormSettings(row);
		}

		public FilterSettings GetFilterSettings(String key)
		{
			DSSettings.DFilterSettingsRow row = this.settings.DFilterSettings.FindBykey(key);
			
			if (row != null)
				return new FilterSettings(row);

			return null;
		}

		public void DeleteFilterSettings(String key)
		{
			FilterSettings fs = this.GetFilterSettings(key);
			if (fs != null)
				fs.Remove();
		}

		/// <summary>
		/// The key holds only location and user, so name plays no part in the lookup.
		/// </summary>
		public FilterSettings GetFilterSettings(String location, String name, String user)
		{
			return this.GetFilterSettings(location + "." + user);
		}

		/// <summary>
		/// A filter found for the location and user under another name is removed with its
		/// parameters and replaced by a new empty one with this name.
		/// </summary>
		public FilterSettings GetSafeFilterSettings(String location, String name, String user)
		{
			FilterSettings fs = this.GetFilterSettings(location, name, user);
			
			if (fs != null)
			{	
				if (fs.Name == name) 
					return fs;
				fs.Remove();
			}

			DSSettings.DFilterSettingsRow row = this.settings.DFilterSettings.NewDFilterSettingsRow();
			row.key = location + "." + user;
			row.location = location;
			row.user = user;
			row.name = name;
			this.settings.DFilterSettings.AddDFilterSettingsRow(row);
			fs = new FilterSettings(row);
			
			return fs;
		}

		public SectionSettings GetSectionSettings(String key)
		{
			DSSettings.DSectionSettingsRow row = this.settings.DSectionSettings.FindBykey(key);
			if (row != null)
				return new SectionSettings(row);
		
			return null;
		}

		public SectionSettings GetSectionSettings(String name, String user)
		{
			return this.GetSectionSettings(name + "." + user);
		}

		public SectionSettings GetSafeSectionSettings(String name, String user)
		{
			SectionSettings ss = this.GetSectionSettings(name, user);
			if (ss != null)
				return ss;

			DSSettings.DSectionSettingsRow row = this.settings.DSectionSettings.NewDSectionSettingsRow();
			row.key = name + "." + user;
			row.user = user;
			row.name = name;
			this.settings.DSectionSettings.AddDSectionSettingsRow(row);
			return new SectionSettings(row);
		}

		/// <summary>
		/// Uses only the first row, and returns null when the table is empty.
		/// </summary>
		public ProductInfoSetting GetProductInfo()
		{
			ProductInfoSetting pis = null;
			if (this.settings.DProductInfo.Count>0)
				pis = new ProductInfoSetting(this.settings.DProductInfo[0]);
			return pis;
		}

		/// <summary>
		/// Clearing first leaves only the given product's row after the merge.
		/// </summary>
		public void AddProductInfo(ProductInfoSetting ProductInfo)
		{
			this.settings.DProductInfo.Clear();
			this.settings.Merge(ProductInfo.DS);
		}

		public IList GetAllSectionSettings()
		{
			ArrayList rl = new ArrayList();
			foreach (DSSettings.DSectionSettingsRow row in this.settings.DSectionSettings)
			{
				rl.Add(new SectionSettings(row));
			}
			rl.Sort(new SortDefaults());
			return rl;
		}

		public void ClearSectionSettings()
		{
			this.settings.DSectionSettings.Clear();
		}
	}

	/// <summary>
	/// Orders default grid settings before non-default ones; two of the same kind compare equal.
	/// </summary>
	public class SortDefaults : IComparer
	{
		int IComparer.Compare( Object x, Object y )  
		{
			if(((GridSettings)x).IsDefault && ((GridSettings)y).IsDefault) return	0;
			if(((GridSettings)x).IsDefault && !((GridSettings)y).IsDefault) return	-1;
			if(!((GridSettings)x).IsDefault && ((GridSettings)y).IsDefault) return	1;
			return 0;
		}
	}
}
