using System;
using log4net;
using System.Collections;
using System.Collections.Specialized;
using System.Xml;
using App.Resources;
using Dialogs2;

namespace App.GridRules
{
    [System.Runtime.InteropServices.ComVisible(true)]
	public class MigrationV19 : XmlMigration
	{
		public MigrationV19()
		{
			this.log = LogManager.GetLogger(typeof(MigrationV19));
			this.version = new Version(1, 9, 0, 0);
		}

		public override Hashtable GetItems(string settingSectionLayerName, bool isIncludeDefailt)
		{
			IList newColumnLayoutList = new ArrayList();

			return this.ToHashtable(newColumnLayoutList);
		}

		public override Hashtable LoadRecord(string settingSectionLayerName)
		{
			IList newListLayout= new ArrayList();

			return this.ToHashtable(newListLayout);
		}

		public override StringCollection GetIgnoredNames(string settingLayerName)
		{
			return new StringCollection();
		}

		public override void MigrateSection(string settingSectionLayerName)
		{
			// This section skips the base logic entirely; with the empty tables the base logic
			// would have changed nothing anyway.
			if (settingSectionLayerName == StringTable.BOs())
			{
				this.renameColumnLayout(StringTable.Ks(), StringTable.DRl(), settingSectionLayerName);
				return;
			}
			base.MigrateSection(settingSectionLayerName);
		}

		/// <summary>
		/// Переименование раскладки настройки
		/// </summary>
		private void renameColumnLayout(string fromColumnName, string toColumnName, string settingSectionLayerName)
		{
			XmlNodeList columnLayoutNodes = this.SelectNodes(settingSectionLayerName);

			foreach(XmlNode allNode in columnLayoutNodes)
			{
				XmlNode nameNode = this.SelectChild(allNode, StringTable.BoB());

				// A binary StrComp is an exact, case-sensitive match that returns 0 on equality;
				// each selected node is expected to have the name child, since a missing one
				// leaves nameNode null.
				if (Microsoft.VisualBasic.Strings.StrComp(nameNode.InnerText, fromColumnName, Microsoft.VisualBasic.CompareMethod.Binary) == 0)
				{
					nameNode.InnerText = toColumnName;
				}
			}
		}

	}
}
