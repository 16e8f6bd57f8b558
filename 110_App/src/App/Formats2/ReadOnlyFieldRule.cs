/*
 * Supplies, only for SectionKey04, two column definitions from GetItems and a different two from
 * LoadRecord. All other sections get empty tables from both, and GetIgnoredNames is always empty.
 * The leading numbers interleave across the two methods: 22 and 24 come from GetItems, and 21 and
 * 23 from LoadRecord.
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

namespace App.Formats2
{
	[ComVisible(true)]
	public class ReadOnlyFieldRule : XmlMigration
	{
		public ReadOnlyFieldRule()
		{
			this.log = LogManager.GetLogger(typeof(ReadOnlyFieldRule));
			this.version = new Version(6, 1, 0, 0);
		}

		public override Hashtable GetItems(string section, bool flag)
		{
			ArrayList arrayList = new ArrayList();
			string text = section;
			string text2 = text;
			if (Operators.CompareString(text2, StringTable.SectionKey04(), false) == 0)
			{
				// Neither list passes a ColumnAction.
				arrayList.Add(new ColumnDefinition(22, StringTable.FieldName21(), StringTable.Title18(), 70, true, true));
				arrayList.Add(new ColumnDefinition(24, StringTable.FieldName22(), StringTable.Title19(), 70, true, true));
			}
			return base.ToHashtable(arrayList);
		}

		public override Hashtable LoadRecord(string section)
		{
			ArrayList arrayList = new ArrayList();
			string text = section;
			string text2 = text;
			if (Operators.CompareString(text2, StringTable.SectionKey04(), false) == 0)
			{
				// Pairs FieldName06 with Title06, the same pair GroupColumnRule uses for
				// SectionKey01 and SectionKey02.
				arrayList.Add(new ColumnDefinition(21, StringTable.FieldName06(), StringTable.Title06(), 200, true, false));
				arrayList.Add(new ColumnDefinition(23, StringTable.FieldName13(), StringTable.Title20(), 70, true, true));
			}
			return base.ToHashtable(arrayList);
		}

		public override StringCollection GetIgnoredNames(string section)
		{
			return new StringCollection();
		}
	}
}
