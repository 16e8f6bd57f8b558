/*
 * Defines the layout changes that come with version 1.8.0.0. For a few section names it builds
 * lists of ColumnDefinition entries and turns them into tables keyed by field name. The
 * XmlMigration base class uses the GetItems table in ApplyRecords to add missing columns to stored
 * grid layouts. It uses the LoadRecord table in MigrateSection to overwrite the title, width,
 * position and sort of matching column nodes in the settings XML. Any other section name yields an
 * empty table, so this step changes nothing there, and it never marks a column for removal.
 */
using System;
using log4net;
using System.Collections;
using System.Collections.Specialized;
using App.Grid;
using App.Resources;
using Dialogs2;

namespace App.GridRules
{
    [System.Runtime.InteropServices.ComVisible(true)]
	public class MigrationV18 : XmlMigration
	{
		public MigrationV18()
		{
			this.log = LogManager.GetLogger(typeof(MigrationV18));
			this.version = new Version(1, 8, 0, 0);
		}

		public override Hashtable GetItems(string settingSectionLayerName, bool isIncludeDefailt)
		{
			IList newColumnLayoutList = new ArrayList();
			if (settingSectionLayerName == StringTable.BOq())
			{
				// Only this entry passes the caller's default-layout flag through; the entry for
				// the other section always passes true.
				newColumnLayoutList.Add(new ColumnDefinition(3, StringTable.akz(), StringTable.dKp(), 70, true, isIncludeDefailt));
			}
			else if (settingSectionLayerName == StringTable.BOU())
			{
				newColumnLayoutList.Add(new ColumnDefinition(7, StringTable.DEC(), StringTable.ddY(), 70, true, true, ColumnAction.b));
			}

			return this.ToHashtable(newColumnLayoutList);
		}

		/// <summary>
		/// Возвращает все возможные для листа раскладки свойства.
		/// </summary>
		public override Hashtable LoadRecord(string settingSectionLayerName)
		{
			IList newListLayout= new ArrayList();

			if (settingSectionLayerName == StringTable.BOR())
			{
				newListLayout.Add(new ColumnDefinition(StringTable.akz(), StringTable.dKp(), 100, true, true));
				newListLayout.Add(new ColumnDefinition(StringTable.bLz(), StringTable.dKQ(), 100, true, true, ColumnAction.B));
				newListLayout.Add(new ColumnDefinition(StringTable.aLA(), StringTable.dKq(), 100, true, true, ColumnAction.B));
				newListLayout.Add(new ColumnDefinition(StringTable.blA(), StringTable.dKR(), 100, true, true, ColumnAction.B));
			}
			else if (settingSectionLayerName == StringTable.BOq())
			{
				newListLayout.Add(new ColumnDefinition(4, StringTable.GetCachedString18349(), StringTable.dKQ(), 100, true, true, ColumnAction.B));
				newListLayout.Add(new ColumnDefinition(5, StringTable.GetCachedString18350(), StringTable.dKq(), 100, true, true, ColumnAction.B));
				newListLayout.Add(new ColumnDefinition(6, StringTable.GetCachedString18351(), StringTable.dKR(), 100, true, true, ColumnAction.B));
				newListLayout.Add(new ColumnDefinition(7, StringTable.GetCachedString18352(), StringTable.dDz(), 100, true, true, ColumnAction.B));
			}
			else if (settingSectionLayerName == StringTable.BOQ())
			{
				// Unlike the other entries, this one carries an ascending sort, which
				// MigrateSection writes into the column's sort node.
				newListLayout.Add(new ColumnDefinition(StringTable.bLo(), StringTable.BiM(), 20, true, true, Xceed.Grid.SortDirection.Ascending, 0));
				newListLayout.Add(new ColumnDefinition(StringTable.bLQ(), StringTable.BPo(), 100, true, true, ColumnAction.B));
			}

			return this.ToHashtable(newListLayout);
		}

		/// <summary>
		/// An empty collection means MigrateSection deletes no column node for any section.
		/// </summary>
		public override StringCollection GetIgnoredNames(string settingLayerName)
		{
			return new StringCollection();
		}
	}
}
