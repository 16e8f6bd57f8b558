/*
 * Lists three column definitions for each of two grid sections, SectionKey04 and SectionKey16,
 * through GetItems. Every other section, and LoadRecord and GetIgnoredNames for any section, yield
 * empty collections. Both sections get the same three fields, with the same titles and 200 as the
 * fourth argument. They differ only in the leading number, which runs 4 to 6 in one section and 2
 * to 4 in the other.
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
	public class FieldStyleRule : XmlMigration
	{
		public FieldStyleRule()
		{
			this.log = LogManager.GetLogger(typeof(FieldStyleRule));
			this.version = new Version(4, 4, 0, 0);
		}

		public override Hashtable GetItems(string section, bool flag)
		{
			ArrayList arrayList = new ArrayList();
			string obj = section;
			if (Operators.CompareString(obj, StringTable.SectionKey04(), false) == 0)
			{
				arrayList.Add(new ColumnDefinition(4, StringTable.FieldName17(), StringTable.Title14(), 200, true, false, ColumnAction.Add));
				arrayList.Add(new ColumnDefinition(5, StringTable.FieldName18(), StringTable.Title15(), 200, true, false, ColumnAction.Add));
				// The third definition passes no ColumnAction, unlike the two before it.
				arrayList.Add(new ColumnDefinition(6, StringTable.FieldName19(), StringTable.Title16(), 200, true, false));
			}
			else if (Operators.CompareString(obj, StringTable.SectionKey16(), false) == 0)
			{
				arrayList.Add(new ColumnDefinition(2, StringTable.FieldName17(), StringTable.Title14(), 200, true, false, ColumnAction.Add));
				arrayList.Add(new ColumnDefinition(3, StringTable.FieldName18(), StringTable.Title15(), 200, true, false, ColumnAction.Add));
				arrayList.Add(new ColumnDefinition(4, StringTable.FieldName19(), StringTable.Title16(), 200, true, false));
			}
			// An unmatched section hands ToHashtable an empty list.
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
