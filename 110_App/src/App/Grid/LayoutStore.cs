/*
 * Holds the grid settings in one StoreDataSet loaded from an XML file, and hands out wrappers for
 * layouts, folders, bindings, window placements and the version over its rows. Instance creates a
 * shared store on first use. Its constructor runs the upgrader, writes an empty file when none
 * exists and reads the file. Keys are parts joined by StringTable.Separator(), so Find, GetOrAdd
 * and the wrappers must join parts in the same order. Changes stay in memory until Commit writes
 * the file, copies a backup and reloads.
 */
using System;
using System.Collections;
using System.IO;
using System.Windows.Forms;
using App.Resources;

namespace App.Grid
{
	public class LayoutStore
	{

		private readonly static log4net.ILog log = log4net.LogManager.GetLogger(typeof(LayoutStore));
		
		// Singleton
		private static LayoutStore lInstance = null;
		
		/// <summary>
		/// Each construction reads the file, so a store made directly holds its own copy, separate
		/// from Instance.
		/// </summary>
		public LayoutStore()
		{
			this.loadDataSet();
		}
			
		public static LayoutStore Instance
		{
			get
			{
				if(lInstance == null)
				{
					lInstance = new LayoutStore();
				}
				return lInstance;
			}
		}


		/// <summary>
		/// These statics are read each time FilePath or the upgrade is used, so they should be set
		/// before Instance is first used.
		/// </summary>
		public static string Directory = StringTable.Separator();

		public static string FileName = StringTable.SettingsFileName();

		public static string UpgradeSuffix = StringTable.UpgradeSuffix();

		public static string BackupSuffix = StringTable.BackupSuffix();
		
		/// <summary>
		/// Passed to the upgrader as showed; with an empty list an old file is rewritten with no
		/// layouts.
		/// </summary>
		public static System.Collections.ArrayList ExtraKeys = new System.Collections.ArrayList();

		public string FilePath
		{
			get
			{
				return Path.Combine(Directory, FileName);
			}
		}

		/// <summary>
		/// On first load, SaveSettingsFile writes this empty dataset when the file is missing;
		/// loadDataSet then replaces it.
		/// </summary>
		private StoreDataSet lDataSet = new StoreDataSet();

		public void Reset()
		{
			// Discards uncommitted changes and rereads the file.
			lDataSet.Dispose();
			this.loadDataSet();
		}

		private void loadDataSet()
		{

			// The directory must exist before the upgrader or writer touches the file, and the
			// upgrade runs before the read so the reader sees the converted form.
			if(!System.IO.Directory.Exists(Path.GetDirectoryName(FilePath)))
			{
				System.IO.Directory.CreateDirectory(Path.GetDirectoryName(FilePath));
			}

			LayoutFileUpgrader.Upgrade(FilePath,UpgradeSuffix,(string[])ExtraKeys.ToArray(typeof(string)));

			if(!File.Exists(FilePath))
			{
				this.SaveSettingsFile();
			}

			// ----------------- Чтение файла настроек -----------------------------
			lDataSet = new StoreDataSet();
			try
			{
				using (StreamReader streamReader = new StreamReader(FilePath, System.Text.Encoding.Default))
				{
					lDataSet.ReadXml(streamReader, System.Data.XmlReadMode.IgnoreSchema);
				}
			}
			catch(Exception e)
			{
				// A damaged file is kept under the damaged suffix and replaced by a newly written
				// one; the recursive call then repeats the whole load, upgrade included.
				log.Error(e.Message, e);

				if(File.Exists(FilePath + StringTable.DamagedFileSuffix()))
				{
					File.Delete(FilePath + StringTable.DamagedFileSuffix());
				}
				File.Copy(FilePath, FilePath + StringTable.DamagedFileSuffix());
				File.Delete(FilePath);

				MessageDialogs.ShowWarning(null, StringTable.SettingsResetMessage());
				// Нету файла  - создаем его вновь
				this.SaveSettingsFile();
				// Перезагружаемся еще раз
				this.loadDataSet();
			}
		}

		/// <summary>
		/// Создает новый файл в режиме записи и перезаписывает все полученные настройки
		/// </summary>
		private void SaveSettingsFile()
		{
			using (StreamWriter streamWriter = new StreamWriter(FilePath, false, System.Text.Encoding.Default))
			{
				lDataSet.WriteXml(streamWriter, System.Data.XmlWriteMode.IgnoreSchema);
			}
		}

		/// <summary>
		/// Сохранение настроек и запись в файл
		/// </summary>
		public void Commit()
		{
			// AcceptChanges errors are only logged, and the file is written regardless.
			try
			{
				lDataSet.AcceptChanges();
			}
			catch(Exception e)
			{
				log.Error(e);
			}

			using (StreamWriter streamWriter = new StreamWriter(FilePath, false, System.Text.Encoding.Default))
			{
				lDataSet.WriteXml(streamWriter, System.Data.XmlWriteMode.IgnoreSchema);
			}
				
			// The backup overwrites any earlier one; a failure is only logged, and the store is
			// then reread from the file just written.
			try
			{
				File.Copy(FilePath, FilePath + BackupSuffix, true);
			}
			catch(Exception e)
			{
				log.Error(e);
				// нету доступа к модификации файла резервной копии настроек
			}

			// Закрываем файл
			Reset();
		}

		/// <summary>
		/// Обновление схемы данных из файла
		/// </summary>
		public void Reload()
		{
			this.loadDataSet();
		}

		public GridLayout FindLayoutByKey(string name)
		{
			// Each call returns a new wrapper, so two calls give different objects over the same
			// row.
			StoreDataSet.LayoutRow request = lDataSet.Accounts.FindByKey(name);
			if(request != null)
			{
				return new GridLayout(request);
			}
			else
			{
				return null;
			}
		}

		public GridLayout FindLayout(string xml_cell, string value, string display)
		{
			// Example: parts S, N and O look up S, separator, N, separator, O, the same key
			// AddLayout and GridLayout build.
			return this.FindLayoutByKey(xml_cell + StringTable.Separator() + value + StringTable.Separator() + display);
		}

		public GridLayout AddLayout(string xml_cell, string value, string display, bool aContainsDate)
		{
			// No existing key is checked here; the table's own rules decide what happens on a
			// duplicate.
			StoreDataSet.LayoutRow newRequest = lDataSet.Accounts.NewLayoutRow();
			newRequest.SetKey(xml_cell + StringTable.Separator() + value + StringTable.Separator() + display);
			newRequest.SetName(value);
			newRequest.SetOwner(display);
			newRequest.SetSection(xml_cell);
			newRequest.SetIsDefault(aContainsDate);


			lDataSet.Accounts.AddLayoutRow(newRequest);
			return new GridLayout(newRequest);
	
		}

		public void MergeLayout(GridLayout aRequest)
		{
			// Brings a layout built in its own dataset, such as one from Clone or the public
			// constructor, into this store's dataset.
			lDataSet.Merge(aRequest.DataSet);
		}

		/// <summary>
		/// Возвращает коллекцию 
		/// </summary>
		/// <param name="arXmlCell"></param>
		/// <param name="numDtype"></param>
		/// <returns></returns>
		public ArrayList GetLayouts(string arXmlCell, string xml_node, bool numDtype)
		{
			ArrayList Requests = new ArrayList();
			// A layout matches when its key starts with arXmlCell, separator, xml_node, separator.
			// With numDtype true defaults are left out and table order kept; otherwise defaults
			// are included and sorted first.
			foreach(StoreDataSet.LayoutRow request in lDataSet.Accounts)
			{
				if(numDtype)
				{
					if(request.GetKey().StartsWith(arXmlCell + StringTable.Separator() + xml_node + StringTable.Separator()) && !(request.GetIsDefault()))
					{
						Requests.Add(new GridLayout(request));
					}
				}
				else
				{
					if(request.GetKey().StartsWith(arXmlCell + StringTable.Separator() + xml_node + StringTable.Separator()))
					{
						Requests.Add(new GridLayout(request));
					}
				}
			}

			if(!numDtype)
				Requests.Sort(new DefaultFirstComparer());

			return Requests;
		}

		public bool HasLayouts(string arXmlCell, string xml_node)
		{
			// Same match as GetLayouts with numDtype true, stopping at the first hit, so a store
			// holding only default layouts gives false.
			foreach(StoreDataSet.LayoutRow request in lDataSet.Accounts)
			{
				if(request.GetKey().StartsWith(arXmlCell + StringTable.Separator() + xml_node + StringTable.Separator()) && !(request.GetIsDefault()))
				{
					return true;
				}
			}
			return false;
		}

		public void RemoveLayout(string name)
		{
			GridLayout layout = this.FindLayoutByKey(name);
			if(layout != null)
			{
				layout.Remove();
			}
		}

		public IList GetLayoutNames(string arXmlCell, string xml_node)
		{
			ArrayList drn = new ArrayList();
			// Reads through Instance rather than this, so on another store object it lists the
			// shared store's layouts.
			foreach(GridLayout request in Instance.GetLayouts(arXmlCell,xml_node,false))
			{
				drn.Add(request.Owner);
			}
			return drn;
		}

		public IList GetAllLayouts()
		{
			ArrayList reqs = new ArrayList();
			foreach(StoreDataSet.LayoutRow request in lDataSet.Accounts)
			{
				reqs.Add(new GridLayout(request));
			}
			reqs.Sort(new DefaultFirstComparer());
			return reqs;
		}
		
		public WindowPlacement FindWindowPlacement(string control, string name)
		{
			// The key is control, separator, name.
			StoreDataSet.ICollectionHost geometry = lDataSet.Products.FindByKey(control + StringTable.Separator() + name);
			if(geometry != null)
			{
				return new WindowPlacement(geometry);
			}
			else
			{
				return null;
			}
		}

		public WindowPlacement GetOrAddWindowPlacement(string control, string name)
		{
			WindowPlacement geometry = this.FindWindowPlacement(control,name);
			if(geometry!=null)
				return geometry;

			// A new row leaves size and position unset, which WindowPlacement reads as zero.
			StoreDataSet.ICollectionHost newGeometry = lDataSet.Products.NewPlacementRow();
			newGeometry.SetKey(control + StringTable.Separator() + name);
			newGeometry.SetName(name);
			newGeometry.SetControl(control);
			lDataSet.Products.AddPlacementRow(newGeometry);
			return new WindowPlacement(newGeometry);
		}

		public Folder FindFolder(string treeName)
		{
			StoreDataSet.FolderRow filter = lDataSet.Groups.FindByKey(treeName);
			if(filter != null)
			{
				return new Folder(filter);
			}
			else
			{
				return null;
			}
		}

		public void RemoveFolder(string collectionName)
		{
			Folder filter = this.FindFolder(collectionName);
			if(filter != null)
			{
				filter.Remove();
			}
		}

		public Folder FindFolderByParts(string name, string treeName, string rowName)
		{
			// treeName plays no part in the key, which is why GetOrAddFolder checks Category
			// separately.
			return this.FindFolder(name + StringTable.Separator() + rowName);
		}

		public Folder GetOrAddFolder(string name, string treeName, string rowName)
		{

			Folder filter = this.FindFolderByParts(name, treeName, rowName);
			if(filter != null)
			{
				// A folder with the same key but a different Category is removed with its items
				// and recreated empty.
				if(filter.Category == treeName)
				{
					return filter;
				}
				filter.Remove();
			}
			StoreDataSet.FolderRow newFilter = lDataSet.Groups.NewFolderRow();
			newFilter.SetKey(name + StringTable.Separator() + rowName);
			newFilter.SetPath(name);
			newFilter.SetKind(rowName);
			newFilter.SetCategory(treeName);
			lDataSet.Groups.AddFolderRow(newFilter);
			filter = new Folder(newFilter);
			return filter;
		}
		
		public LayoutBinding FindBinding( string name )
		{
			StoreDataSet.LayoutBindingRow report = lDataSet.Regions.FindByKey( name );
			if( report != null )
			{
				return new LayoutBinding(report);
			}
			else
			{
				return null;
			}
		}

		public LayoutBinding FindBindingByParts(string catalog, string name)
		{
			return this.FindBinding( catalog + StringTable.Separator() + name );
		}

		public LayoutBinding GetOrAddBinding(string catalog, string name)
		{
			LayoutBinding report = this.FindBindingByParts(catalog,name);
			if( report != null )
			{
				return report;
			}

			// The key puts catalog first, while the row stores catalog as folder name and name as
			// grid name.
			StoreDataSet.LayoutBindingRow newRow = lDataSet.Regions.NewBindingRow();
			newRow.SetKey(catalog + StringTable.Separator() + name);
			newRow.SetGridName(name);
			newRow.SetFolderName(catalog);
			lDataSet.Regions.AddBindingRow(newRow);
			return new LayoutBinding(newRow);


		}

		public LayoutVersion GetVersion()
		{
			LayoutVersion v = null;
			// Only the first version row is read; the result is null when the table is empty.
			if(lDataSet.Codes.Count > 0)
			{
				v = new LayoutVersion(lDataSet.Codes[0]);
			}
			return v;
		}

		public void SetVersion(LayoutVersion new_version)
		{
			// All version rows are cleared, then new_version's whole dataset is merged in.
			lDataSet.Codes.Clear();
			lDataSet.Merge(new_version.DataSet);
		}

		public IList GetBindings()
		{
			ArrayList aReports = new ArrayList();
			foreach(StoreDataSet.LayoutBindingRow r in lDataSet.Regions)
			{
				aReports.Add(new LayoutBinding(r));
			}
			aReports.Sort(new DefaultFirstComparer());
			return aReports;
		}

		public void ClearBindings()
		{
			lDataSet.Regions.Clear();
		}
	}
}
