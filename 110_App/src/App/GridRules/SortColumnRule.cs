/*
 * Gives GetItems one Modify definition for each of SectionKey03, SectionKey04 and SectionKey05.
 * LoadRecord returns empty tables and GetIgnoredNames returns no names. The MigrateSection
 * override only delegates to the base class, so section migration itself behaves as in
 * XmlMigration.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Runtime.InteropServices;
using App.Grid;
using App.Resources;
using Dialogs2;
using log4net;
using Microsoft.VisualBasic.CompilerServices;
using Xceed.Grid;

namespace App.GridRules
{
	[ComVisible(true)]
	public class SortColumnRule : XmlMigration
	{
		public SortColumnRule()
		{
			this.log = LogManager.GetLogger(typeof(SortColumnRule));
			this.version = new Version(3, 26, 0, 0);
		}

		public override void MigrateSection(string section)
		{
			base.MigrateSection(section);
		}

		public override Hashtable GetItems(string section, bool flag)
		{
			ArrayList arrayList = new ArrayList();
			string obj = section;
			if (Operators.CompareString(obj, StringTable.SectionKey03(), false) == 0)
			{
				// SectionKey03 and SectionKey05 share FieldName04 and Title04 but differ in
				// leading number (5 against 3) and fourth argument (90 against 100). SectionKey04
				// uses FieldName05 with 12 and 110.
				arrayList.Add(new ColumnDefinition(5, StringTable.FieldName04(), StringTable.Title04(), 90, true, false, ColumnAction.Modify));
			}
			else if (Operators.CompareString(obj, StringTable.SectionKey04(), false) == 0)
			{
				arrayList.Add(new ColumnDefinition(12, StringTable.FieldName05(), StringTable.Title05(), 110, true, false, ColumnAction.Modify));
			}
			else if (Operators.CompareString(obj, StringTable.SectionKey05(), false) == 0)
			{
				arrayList.Add(new ColumnDefinition(3, StringTable.FieldName04(), StringTable.Title04(), 100, true, false, ColumnAction.Modify));
			}
			return base.ToHashtable(arrayList);
		}

		public override Hashtable LoadRecord(string section)
		{
			ArrayList arrayList = new ArrayList();
			return base.ToHashtable(arrayList);
		}

		public override StringCollection GetIgnoredNames(string section)
		{
			return new StringCollection();
		}
	}
}
