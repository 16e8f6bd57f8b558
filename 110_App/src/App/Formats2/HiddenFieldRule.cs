/*
 * Contributes one column definition, FieldName23 with leading number 7, which GetItems returns for
 * the SectionKey08 section. Every other section, and LoadRecord and GetIgnoredNames for all
 * sections, give empty collections, and MigrateSection is inherited unchanged.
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
	public class HiddenFieldRule : XmlMigration
	{
		public HiddenFieldRule()
		{
			this.log = LogManager.GetLogger(typeof(HiddenFieldRule));
			this.version = new Version(6, 2, 0, 0);
		}

		public override Hashtable GetItems(string section, bool flag)
		{
			ArrayList arrayList = new ArrayList();
			string text = section;
			string text2 = text;
			if (Operators.CompareString(text2, StringTable.SectionKey08(), false) == 0)
			{
				// Uses the six-argument form, without a ColumnAction.
				arrayList.Add(new ColumnDefinition(7, StringTable.FieldName23(), StringTable.Title21(), 100, true, true));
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
