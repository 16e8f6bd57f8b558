/*
 * Converts a settings file in the older item-based XML layout into the dataset layout, once for
 * each given user. A missing file is ignored; an unparsable one is kept as a .err copy, deleted
 * and reported with a warning; a file already in the dataset namespace is left alone. Otherwise
 * the original is copied under its name plus prefix, each grid item becomes one grid row per user
 * with its child items as column rows, and the result overwrites the file.
 */
using System;
using System.Collections;
using System.Data;
using System.IO;
using System.Text;
using System.Xml;
using log4net;
using OBVEVO.Common.CS;

namespace OBVEVO.Common.CS.USettings
{
	public class USConvert
	{
		private static ILog log = LogManager.GetLogger(typeof(UserSettings));

		private USConvert()
		{
		}

		public static void XmlToDataSet(String fileSettings, String prefix, String[] users)
		{
			if (!File.Exists(fileSettings)) return;

			//переводим существующие настройки для совместимости с новой версией (1.1)
			XmlDocument xmlNewDoc = new XmlDocument();

			StreamReader streamReader = null;
			bool errRead = false;
			try
			{
				streamReader = new StreamReader(fileSettings, System.Text.Encoding.Default);
				xmlNewDoc.Load(streamReader);
			}
			catch(Exception ex)
			{
				// Closed here because the file is copied and deleted next; setting it to null
				// keeps the finally block from closing it again.
				if(streamReader != null) {streamReader.Close(); streamReader = null;}
				log.Error(ex);
				if (File.Exists(fileSettings + ".err")) File.Delete(fileSettings + ".err");
				File.Copy(fileSettings, fileSettings + ".err");
				File.Delete(fileSettings);
				AlertCS.Warning(null, "Произошла ошибка при чтении настроек разделов.\nБудут использованы предопределенные настройки.");
				errRead = true;
			}
			finally
			{
				if(streamReader != null) {streamReader.Close();}
			}
			if (errRead)
			{
				return;
			}

			// A root element in the dataset's namespace is taken as a file DSSettings already
			// wrote, so no conversion is done.
			if("http://tempuri.org/DSSettings.xsd" == xmlNewDoc.DocumentElement.NamespaceURI) return;

			if (File.Exists(fileSettings + prefix)) File.Delete(fileSettings + prefix);
			File.Copy(fileSettings, fileSettings + prefix);

			DSSettings ds = new DSSettings();

			//чтобы определить есть ли уже такая таблица или нет			
			Hashtable gridKeys = new Hashtable();


			foreach (XmlNode xmln in xmlNewDoc.SelectNodes("user_settings/item"))
			{
				String grid = xmln.Attributes["name"]==null?"":xmln.Attributes["name"].InnerText;
				String gridName = xmln.Attributes["username"]==null?"":xmln.Attributes["username"].InnerText;
                // Names starting with SystemGridSettings are blanked so the next check skips those
                // items.
                if (gridName.StartsWith("SystemGridSettings"))
                    gridName = "";
				if (grid == "" || gridName == "") continue;
				foreach (String user in users)
				{
					String tempKey = grid + "." + user + "." + gridName;
					// Keys already built are remembered, so a repeated grid, user and name is
					// skipped instead of adding a second row with the same key.
					if (gridKeys.Contains(tempKey)) continue;
					gridKeys.Add(tempKey, tempKey);

					GridSettings newGs = new GridSettings(ds, grid, user, gridName, false);
					foreach (XmlNode xmlncol in xmln.SelectNodes("item"))
					{
						String column = xmlncol.Attributes["name"]==null?"":xmlncol.Attributes["name"].InnerText;
						String colTitle = xmlncol.Attributes["Title"]==null?"":xmlncol.Attributes["Title"].InnerText;
						// Absent attributes take defaults: visible and read-only true, indexes and
						// widths -1, direction None, alignment Left. A present but malformed
						// number or boolean throws out of the method.
						bool colVisible = xmlncol.Attributes["Visible"]==null?true:Boolean.Parse(xmlncol.Attributes["Visible"].InnerText);
						int colVisibleIndex = xmlncol.Attributes["VisibleIndex"]==null?-1:Int32.Parse(xmlncol.Attributes["VisibleIndex"].InnerText);
						int colSortIndex = xmlncol.Attributes["SortIndex"]==null?-1:Int32.Parse(xmlncol.Attributes["SortIndex"].InnerText);
						String colSortDerection = xmlncol.Attributes["SortDirection"]==null?"None":xmlncol.Attributes["SortDirection"].InnerText;
						int colGroupIndex = xmlncol.Attributes["GroupIndex"]==null?-1:Int32.Parse(xmlncol.Attributes["GroupIndex"].InnerText);
						String colFormatSpecifer = xmlncol.Attributes["FormatSpecifer"]==null?"":xmlncol.Attributes["FormatSpecifer"].InnerText;
						String colAligment = xmlncol.Attributes["Aligment"]==null?"Left":xmlncol.Attributes["Aligment"].InnerText;
						bool colReadOnly = xmlncol.Attributes["ReadOnly"]==null?true:Boolean.Parse(xmlncol.Attributes["ReadOnly"].InnerText);
						int colWidth = xmlncol.Attributes["Width"]==null?-1:Int32.Parse(xmlncol.Attributes["Width"].InnerText);
						int colMinWidth = xmlncol.Attributes["MinWidth"]==null?-1:Int32.Parse(xmlncol.Attributes["MinWidth"].InnerText);

						if (column == "") continue;
						ColumnSettings colSettings = newGs.AddColumnSettings(column);
						colSettings.Title = colTitle;
						colSettings.Visible = colVisible;
						colSettings.VisibleIndex = colVisibleIndex;
						colSettings.SortIndex = colSortIndex;
						colSettings.GroupIndex = colGroupIndex;
						colSettings.FormatSpecifer = colFormatSpecifer;
						colSettings.ReadOnly = colReadOnly;
						colSettings.Width = colWidth;
						colSettings.MinWidth = colMinWidth;
						// Both parses share one try, so a bad direction also leaves alignment
						// unset, and the error is ignored.
						try
						{
							colSettings.SortDirection = (Xceed.Grid.SortDirection)Enum.Parse(typeof(Xceed.Grid.SortDirection), colSortDerection);
							colSettings.Aligment = (Xceed.Grid.HorizontalAlignment)Enum.Parse(typeof(Xceed.Grid.HorizontalAlignment), colAligment);
						}
						catch{}

					}
				}
			}

			// Written without schema, matching how InitFile reads the file back.
			StreamWriter streamWriter = new StreamWriter(fileSettings, false, System.Text.Encoding.Default);
			ds.WriteXml(streamWriter, XmlWriteMode.IgnoreSchema);
			streamWriter.Close();
		}
	}
}
