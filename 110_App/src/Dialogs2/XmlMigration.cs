/*
 * Base class for one versioned step of the layout upgrade. A subclass sets version and supplies
 * three tables per section name. GetItems gives columns that ApplyRecords adds to in-memory grid
 * layouts. LoadRecord gives column settings that MigrateSection writes into the settings XML.
 * GetIgnoredNames gives column names that MigrateSection deletes from the XML. AttachDocument must
 * run before MigrateSection or any of the XPath helpers, because they read the document and the
 * namespace manager it sets.
 */
using log4net;
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Xml;
using GARTARO.DBHelpers;
using App.Grid;
using App.Resources;

namespace Dialogs2
{
	[System.Runtime.InteropServices.ComVisible(true)]
	public abstract class XmlMigration
	{
		private XmlDocument mSettingFile;
		private string mSettingSectionPrefix;
		private XmlNamespaceManager mSettingFileNamespaceManager;

		protected ILog log;
		protected Version version;

		public abstract Hashtable GetItems(string settingLayerName, bool isIncludeDefailt);

		/// <summary>
		/// Возвращает все возможные для листа раскладки свойства.
		/// </summary>
		public abstract Hashtable LoadRecord(string settingLayerName);

		/// <summary>
		/// Возвращает колонки по умолчанию, которые должны быть удалены из раскладки
		/// </summary>
		/// <param name="settingLayerName">Раскладка</param>
		/// <returns>Список колонок по умолчанию</returns>
		public abstract StringCollection GetIgnoredNames(string settingLayerName);

		/// <summary>
		/// Конструктор класса
		/// </summary>
		public XmlMigration( )
		{
			this.mSettingSectionPrefix = StringTable.Boa();
		}


		public void AttachDocument(XmlDocument settingFile)
		{
			this.mSettingFile = settingFile;
			this.mSettingFileNamespaceManager = new XmlNamespaceManager(mSettingFile.NameTable);
			// The prefix is bound to the namespace of the document's first child, so prefixed
			// XPath matches elements in that namespace; that first child must be the root element,
			// not a declaration.
			this.mSettingFileNamespaceManager.AddNamespace(this.mSettingSectionPrefix, this.ReadLastSequence().NamespaceURI);
		}

		public virtual void MigrateSection(string settingSectionLayerName)
		{
			XmlNodeList columnLayoutNodes = this.SelectNodes(settingSectionLayerName);

			Hashtable newColumnLayout = this.LoadRecord(settingSectionLayerName);
			StringCollection defailtColumnLayot = this.GetIgnoredNames(settingSectionLayerName);

			foreach(XmlNode allNode in columnLayoutNodes)
			{
				XmlNode nameNode = this.SelectChild(allNode, StringTable.BoB());
				XmlNode titleNode = this.SelectChild(allNode, StringTable.cs());
				XmlNode widthNode = this.SelectChild(allNode, StringTable.Bob());
				XmlNode insertPriorityNode = this.SelectChild(allNode, StringTable.BoC());
				XmlNode sortNode = this.SelectChild(allNode, StringTable.Boc());

				// Entries are keyed by field name, so a node is updated only when its name child
				// matches a key exactly.
				if (newColumnLayout.ContainsKey(nameNode.InnerText))
				{
					ColumnDefinition item = (ColumnDefinition)newColumnLayout[nameNode.InnerText];

					log.InfoFormat(StringTable.BoD(), nameNode.InnerText, titleNode.InnerText, item.Title);
					titleNode.InnerText = item.Title;

					log.InfoFormat(StringTable.Bod(), nameNode.InnerText, widthNode.InnerText, item.Width);
					widthNode.InnerText = item.Width.ToString();

					// A zero or negative Position leaves the stored insert priority as it was.
					if (item.Position > 0)
					{
						insertPriorityNode.InnerText = item.Position.ToString();
					}

					log.InfoFormat(StringTable.BoE(), nameNode.InnerText, sortNode.InnerText, item.Sort);
					// Sort is stored as the enum's integer value, not its name.
					sortNode.InnerText = ((int)item.Sort).ToString();
				}

				if (defailtColumnLayot.Contains(nameNode.InnerText))
				{
					log.InfoFormat(StringTable.Boe(), nameNode.InnerText);
					// Matching nodes are removed from the document's first child, so they must be
					// its direct children.
					this.ReadLastSequence().RemoveChild(allNode);
				}
			}

			newColumnLayout.Clear();
			defailtColumnLayot.Clear();
		}

		public void ApplyRecords(IList layers)
		{
			foreach(GridLayout gridLayer in layers)
			{
				bool isIncludeDefailt = gridLayer.IsDefault;
				Hashtable newColumnLayout = this.GetItems(gridLayer.Section, isIncludeDefailt);

				// An empty table skips the layout. Otherwise, entries for columns the layout
				// already has are dropped first, so only missing columns are added: a table with A
				// and B, for a layout that already has A, adds only B.
				if (newColumnLayout.Count > 0)
				{
					foreach(GridRowProxy item in gridLayer.Columns)
					{
						if (newColumnLayout.Contains(item.Name))
						{
							newColumnLayout.Remove(item.Name);
						}
					}

					GridColumnBuilder.ApplyColumnSpecs(gridLayer, new ArrayList(newColumnLayout.Values));
					foreach (ColumnDefinition item in newColumnLayout.Values)
					{
						// FindColumn relies on ApplyColumnSpecs having added each column under its
						// FieldName.
						gridLayer.FindColumn(item.FieldName).MinWidth = item.Position;
					}
				}
			}
		}


		public XmlNode SelectChild(XmlNode parentNode, string subNodeName)
		{
			string xPath = string.Format(StringTable.BoF(), this.mSettingSectionPrefix, subNodeName);
			return parentNode.SelectSingleNode(xPath, this.mSettingFileNamespaceManager);
		}

		public XmlNodeList SelectNodes(string settingSectionName)
		{
			string xPath = string.Format(StringTable.Bof(), settingSectionName, this.mSettingSectionPrefix);
			return mSettingFile.SelectNodes(xPath, this.mSettingFileNamespaceManager);
		}

		public XmlNode ReadLastSequence( )
		{
			return mSettingFile.ChildNodes[0];
		}

		public Version GetExposureRecipients( )
		{
			// A subclass that never sets version returns null here; Version.CompareTo(null) is
			// positive, so IsMigrationNeeded never selects that subclass.
			return this.version;
		}

		#region Utills
		protected Hashtable ToHashtable(IList columnLayoutList)
		{
			Hashtable newColumnLayout = new Hashtable();
			foreach(ColumnDefinition item in columnLayoutList)
			{
				// Hashtable.Add throws on a duplicate or null FieldName, so each subclass list
				// must name every field only once.
				newColumnLayout.Add(item.FieldName, item);
			}
			return newColumnLayout;
		}
		#endregion
	}


}
