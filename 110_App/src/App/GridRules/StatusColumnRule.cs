/*
 * Defines only a Replace entry for FieldName09, which GetItems returns when the section is
 * SectionKey01 or SectionKey02. Every other section, LoadRecord for all sections, and
 * GetIgnoredNames yield empty collections, and MigrateSection is inherited.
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
	public class StatusColumnRule : XmlMigration
	{
		public StatusColumnRule()
		{
			this.log = LogManager.GetLogger(typeof(StatusColumnRule));
			this.version = new Version(3, 28, 0, 0);
		}

		public override Hashtable GetItems(string section, bool flag)
		{
			ArrayList arrayList = new ArrayList();
			string obj = section;
			// Either key selects the same entry; the comparison is case-sensitive.
			if (Operators.CompareString(obj, StringTable.SectionKey01(), false) == 0 || Operators.CompareString(obj, StringTable.SectionKey02(), false) == 0)
			{
				arrayList.Add(new ColumnDefinition(7, StringTable.FieldName09(), StringTable.Title09(), 100, true, true, ColumnAction.Replace));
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
