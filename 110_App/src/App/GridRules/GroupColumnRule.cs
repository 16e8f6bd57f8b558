/*
 * Maps section names to column definitions through long if-else chains. GetItems adds one Add
 * definition for SectionKey01 and SectionKey02, and LoadRecord adds one or two definitions for
 * SectionKey01, 02 and 06 through 15. Most LoadRecord branches add the same FieldName02 and
 * Title07 Replace entry, varying only the leading number per section. GetIgnoredNames is always
 * empty and MigrateSection is inherited.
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
	public class GroupColumnRule : XmlMigration
	{
		public GroupColumnRule()
		{
			this.log = LogManager.GetLogger(typeof(GroupColumnRule));
			this.version = new Version(3, 27, 0, 0);
		}

		public override Hashtable GetItems(string section, bool flag)
		{
			ArrayList arrayList = new ArrayList();
			string text = section;
			string text2 = text;
			// Both section keys share this one branch, so they get identical definitions.
			if (Operators.CompareString(text2, StringTable.SectionKey01(), false) == 0 || Operators.CompareString(text2, StringTable.SectionKey02(), false) == 0)
			{
				arrayList.Add(new ColumnDefinition(14, StringTable.FieldName06(), StringTable.Title06(), 250, true, false, ColumnAction.Add));
			}
			return base.ToHashtable(arrayList);
		}

		public override Hashtable LoadRecord(string section)
		{
			ArrayList arrayList = new ArrayList();
			string text = section;
			string text2 = text;
			// Branches are checked top to bottom with a case-sensitive comparison, and the first
			// match wins; a section matching none yields an empty table.
			if (Operators.CompareString(text2, StringTable.SectionKey01(), false) == 0 || Operators.CompareString(text2, StringTable.SectionKey02(), false) == 0)
			{
				arrayList.Add(new ColumnDefinition(13, StringTable.FieldName02(), StringTable.Title07(), 50, true, true, ColumnAction.Replace));
				// Besides the FieldName02 Replace entry, these two sections get a Modify entry for
				// FieldName07. SectionKey06 instead gets a Modify entry for FieldName08 under the
				// same Title08, with no FieldName02 entry.
				arrayList.Add(new ColumnDefinition(7, StringTable.FieldName07(), StringTable.Title08(), 120, true, true, ColumnAction.Modify));
			}
			else if (Operators.CompareString(text2, StringTable.SectionKey06(), false) == 0)
			{
				arrayList.Add(new ColumnDefinition(4, StringTable.FieldName08(), StringTable.Title08(), 120, true, true, ColumnAction.Modify));
			}
			else if (Operators.CompareString(text2, StringTable.SectionKey07(), false) == 0)
			{
				// From here on, the FieldName02 entry's leading number is set per section: 6 for
				// SectionKey07, 9 for 08 and 15, 5 for 09, 13 and 14, 4 for 10 and 11, and 10 for
				// 12.
				arrayList.Add(new ColumnDefinition(6, StringTable.FieldName02(), StringTable.Title07(), 50, true, true, ColumnAction.Replace));
			}
			else if (Operators.CompareString(text2, StringTable.SectionKey08(), false) == 0)
			{
				arrayList.Add(new ColumnDefinition(9, StringTable.FieldName02(), StringTable.Title07(), 50, true, true, ColumnAction.Replace));
			}
			else if (Operators.CompareString(text2, StringTable.SectionKey09(), false) == 0)
			{
				arrayList.Add(new ColumnDefinition(5, StringTable.FieldName02(), StringTable.Title07(), 50, true, true, ColumnAction.Replace));
			}
			else if (Operators.CompareString(text2, StringTable.SectionKey10(), false) == 0 || Operators.CompareString(text2, StringTable.SectionKey11(), false) == 0)
			{
				arrayList.Add(new ColumnDefinition(4, StringTable.FieldName02(), StringTable.Title07(), 50, true, true, ColumnAction.Replace));
			}
			else if (Operators.CompareString(text2, StringTable.SectionKey12(), false) == 0)
			{
				arrayList.Add(new ColumnDefinition(10, StringTable.FieldName02(), StringTable.Title07(), 50, true, true, ColumnAction.Replace));
			}
			else if (Operators.CompareString(text2, StringTable.SectionKey13(), false) == 0)
			{
				// SectionKey13 and SectionKey14 have separate branches with identical content, so
				// a change to one does not reach the other.
				arrayList.Add(new ColumnDefinition(5, StringTable.FieldName02(), StringTable.Title07(), 50, true, true, ColumnAction.Replace));
			}
			else if (Operators.CompareString(text2, StringTable.SectionKey14(), false) == 0)
			{
				arrayList.Add(new ColumnDefinition(5, StringTable.FieldName02(), StringTable.Title07(), 50, true, true, ColumnAction.Replace));
			}
			else if (Operators.CompareString(text2, StringTable.SectionKey15(), false) == 0)
			{
				arrayList.Add(new ColumnDefinition(9, StringTable.FieldName02(), StringTable.Title07(), 50, true, true, ColumnAction.Replace));
			}
			return base.ToHashtable(arrayList);
		}

		public override StringCollection GetIgnoredNames(string section)
		{
			return new StringCollection();
		}
	}
}
