/*
 * Returns two column definitions from GetItems for each of SectionKey16, SectionKey07 and
 * SectionKey08, and nothing for any other section. LoadRecord and GetIgnoredNames are always
 * empty. Every definition carries an explicit ColumnAction: SectionKey16 gets an Add and a Modify
 * entry, and the other two sections get Replace entries.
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

namespace App.GridRules
{
	[ComVisible(true)]
	public class ActionColumnRule : XmlMigration
	{
		public ActionColumnRule()
		{
			this.log = LogManager.GetLogger(typeof(ActionColumnRule));
			this.version = new Version(3, 29, 0, 0);
		}

		public override Hashtable GetItems(string section, bool flag)
		{
			ArrayList arrayList = new ArrayList();
			string text = section;
			string text2 = text;
			// Branches are tried in order with a case-sensitive comparison, and a section matching
			// none returns an empty table.
			if (Operators.CompareString(text2, StringTable.SectionKey16(), false) == 0)
			{
				arrayList.Add(new ColumnDefinition(7, StringTable.FieldName10(), StringTable.Title01(), 30, true, true, ColumnAction.Add));
				// The Modify entry comes second in the list even though its leading number 5 is
				// lower than the 7 of the first.
				arrayList.Add(new ColumnDefinition(5, StringTable.FieldName05(), StringTable.Title05(), 60, true, false, ColumnAction.Modify));
			}
			else if (Operators.CompareString(text2, StringTable.SectionKey07(), false) == 0)
			{
				// SectionKey07 and SectionKey08 get the same two fields and titles; only the
				// leading numbers differ, 8 and 9 here against 13 and 14 below.
				arrayList.Add(new ColumnDefinition(8, StringTable.CachedString16577(), StringTable.Title10(), 50, true, true, ColumnAction.Replace));
				arrayList.Add(new ColumnDefinition(9, StringTable.CachedString16581(), StringTable.Title11(), 50, true, true, ColumnAction.Replace));
			}
			else if (Operators.CompareString(text2, StringTable.SectionKey08(), false) == 0)
			{
				arrayList.Add(new ColumnDefinition(13, StringTable.CachedString16577(), StringTable.Title10(), 50, true, true, ColumnAction.Replace));
				arrayList.Add(new ColumnDefinition(14, StringTable.CachedString16581(), StringTable.Title11(), 50, true, true, ColumnAction.Replace));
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
