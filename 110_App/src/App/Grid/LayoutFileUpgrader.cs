/*
 * Converts a layout settings file from an older XML form into the dataset form, in place. If the
 * file cannot be loaded, it is kept as a damaged copy, deleted, and the user is warned. A file
 * whose root namespace equals the checked value is left untouched. Otherwise the file is backed
 * up, each old layout node becomes one GridLayout per entry in showed, with columns from its child
 * nodes, and the file is overwritten with the new dataset.
 */
using System;
using System.Xml;
using System.IO;
using System.Collections;
using System.Text;
using App.Resources;


namespace App.Grid
{
	public class LayoutFileUpgrader
	{
		private LayoutFileUpgrader()
		{
		}

		public static void Upgrade(string FileName, string rFileName, string[] showed)
		{
			// The logger is named after LayoutStore, so messages appear under the store's logger.
			log4net.ILog log = log4net.LogManager.GetLogger(typeof(LayoutStore));
			
			if (!File.Exists(FileName))
			{
				return;
			}

			XmlDocument doc = new XmlDocument();
			// With no resolver the document does not fetch external resources while loading.
			doc.XmlResolver = null;
			StreamReader sr = null;
			bool erClear = false;

			try
			{
				sr = new StreamReader (FileName, Encoding.Default);
				doc.Load(sr);
			}
			catch (Exception e)
			{
				// The reader is closed before the copy and delete, and set to null so finally does
				// not close it again.
				if (sr != null)
				{
					sr.Close();
					sr = null;
					
				}
				log.Error(e);
				if (File.Exists(FileName + StringTable.DamagedFileSuffix()))
				{
					File.Delete(FileName + StringTable.DamagedFileSuffix());
				}
				File.Copy(FileName, FileName + StringTable.DamagedFileSuffix());
				File.Delete(FileName);

				MessageDialogs.ShowWarning(null, StringTable.SettingsResetMessage());
				erClear = true;
			}
			finally
			{
				if (sr != null)
				{
					sr.Close();
				}
			}

			// After a reset the file is gone, so there is nothing to convert; LayoutStore then
			// writes a new empty file.
			if (erClear) return;


			// A matching namespace means the file is treated as already converted.
			if(doc.DocumentElement.NamespaceURI == StringTable.CachedString878())
			{
				return;
			}


			// The backup path is FileName with rFileName appended; an older backup is replaced.
			if(File.Exists(FileName + rFileName ))
			{
				File.Delete(FileName + rFileName );
			}
			File.Copy(FileName,FileName + rFileName );

			StoreDataSet dataSet = new StoreDataSet();
 
			// Keys already created, so old nodes repeating the same name, entry and owner yield
			// one layout.
			Hashtable duplicate = new Hashtable();

			foreach(XmlNode remove_request in doc.SelectNodes(StringTable.LayoutNodesXPath()))
			{
				string chosen = remove_request.Attributes[StringTable.NameAttribute()] == null ? StringTable.NoValue() : remove_request.Attributes[StringTable.NameAttribute()].InnerText;
				string description = remove_request.Attributes[StringTable.OwnerAttribute()] == null ? StringTable.NoValue() : remove_request.Attributes[StringTable.OwnerAttribute()].InnerText;
				// Owners with this prefix are dropped the same way as a missing owner, so such
				// layouts are skipped.
				if (description.StartsWith(StringTable.ObsoleteOwnerPrefix() ))
				{
					description = StringTable.NoValue();
				}

				if(chosen == StringTable.NoValue() || description == StringTable.NoValue())
				{
					continue;
				}

				// Each old layout is copied once per entry in showed, with that entry as the
				// layout Name; two entries give two keys differing only in the middle part.
				foreach(string name in showed)
				{
					string key = chosen + StringTable.Separator() + name + StringTable.Separator() + description;
					if(duplicate.ContainsKey(key))
					{
						continue;
					}
					duplicate.Add(key, key);

					// Converted layouts are never marked default.
					GridLayout newRequest = new GridLayout(dataSet, chosen, name, description, false);

					foreach(XmlNode remove_filter in remove_request.SelectNodes(StringTable.ColumnNodesXPath()))
					{
						string field_name = remove_filter.Attributes[StringTable.NameAttribute()] == null ? StringTable.NoValue() : remove_filter.Attributes[StringTable.NameAttribute()].InnerText;
						string header_text = remove_filter.Attributes[StringTable.DescriptionAttribute()] == null ? StringTable.NoValue() : remove_filter.Attributes[StringTable.DescriptionAttribute()].InnerText;
						// Missing attributes fall back to defaults: true for visible and frozen,
						// -1 for numbers, StringTable values for text; a present but malformed
						// boolean or integer makes Parse throw out of Upgrade.
						bool visible = remove_filter.Attributes[StringTable.VisibleAttribute()] == null ? true : bool.Parse(remove_filter.Attributes[StringTable.VisibleAttribute()].InnerText);
						int visibleIndex = remove_filter.Attributes[StringTable.MinWidthAttribute()] == null ? -1 : int.Parse(remove_filter.Attributes[StringTable.MinWidthAttribute()].InnerText);
						int width = remove_filter.Attributes[StringTable.MaxWidthAttribute()] == null ? -1 : int.Parse(remove_filter.Attributes[StringTable.MaxWidthAttribute()].InnerText);
						string sortDirection = remove_filter.Attributes[StringTable.SortDirectionAttribute()] == null ? StringTable.DefaultSortDirection() : remove_filter.Attributes[StringTable.SortDirectionAttribute()].InnerText;
						int sortIndex = remove_filter.Attributes[StringTable.DepthAttribute()] == null ? -1 : int.Parse(remove_filter.Attributes[StringTable.DepthAttribute()].InnerText);
						string Summary = remove_filter.Attributes[StringTable.FormatAttribute()] == null ? StringTable.NoValue() : remove_filter.Attributes[StringTable.FormatAttribute()].InnerText;
						string HorizontalAlignment = remove_filter.Attributes[StringTable.AlignmentAttribute()] == null ? StringTable.DefaultAlignment() : remove_filter.Attributes[StringTable.AlignmentAttribute()].InnerText;
						bool ReadOnly = remove_filter.Attributes[StringTable.FrozenAttribute()] == null ? true : bool.Parse(remove_filter.Attributes[StringTable.FrozenAttribute()].InnerText);
						int FilterOrder = remove_filter.Attributes[StringTable.PriorityAttribute()] == null ? -1 : int.Parse(remove_filter.Attributes[StringTable.PriorityAttribute()].InnerText);
						int FactType = remove_filter.Attributes[StringTable.IndexAttribute()] == null ? -1 : int.Parse(remove_filter.Attributes[StringTable.IndexAttribute()].InnerText);
						// Columns without a name are skipped.
						if(!(field_name == StringTable.NoValue()))
						{
							GridRowProxy newFilter = newRequest.AddColumn(field_name);
							newFilter.Description = header_text;
							newFilter.Visible = visible;
							newFilter.MinWidth = visibleIndex;
							newFilter.MaxWidth = width;
							newFilter.Depth = sortIndex;
							newFilter.Format = Summary;
							newFilter.Frozen = ReadOnly;
							newFilter.Priority = FilterOrder;
							newFilter.Index = FactType;
							// Unknown text is ignored; if the direction fails to parse, the
							// alignment is not set either, leaving both as the new row holds them.
							try
							{
								newFilter.SortDirection = (Xceed.Grid.SortDirection)Enum.Parse(typeof(Xceed.Grid.SortDirection),sortDirection);
								newFilter.HorizontalAlignment = (Xceed.Grid.HorizontalAlignment)Enum.Parse(typeof(Xceed.Grid.HorizontalAlignment),HorizontalAlignment);
							}
							catch
							{
							}
						}
					}
				}
			}
			{
				// The file keeps only the converted layouts, written without schema in the same
				// default encoding used to read it.
				StreamWriter streamWriter = new StreamWriter(FileName,false,Encoding.Default);
				dataSet.WriteXml(streamWriter, System.Data.XmlWriteMode.IgnoreSchema);
				streamWriter.Close();
			}
		}
	}
}
