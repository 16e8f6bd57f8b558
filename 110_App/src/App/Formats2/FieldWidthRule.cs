/*
 * Contributes one column definition, FieldName20 with leading number 3, which GetItems returns for
 * the SectionKey07 section. Every other section, and LoadRecord and GetIgnoredNames for all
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
	public class FieldWidthRule : XmlMigration
	{
		public FieldWidthRule()
		{
			this.log = LogManager.GetLogger(typeof(FieldWidthRule));
			this.version = new Version(5, 3, 0, 0);
		}

		public override Hashtable GetItems(string section, bool flag)
		{
			ArrayList arrayList = new ArrayList();
			string text = section;
			string text2 = text;
			if (Operators.CompareString(text2, StringTable.SectionKey07(), false) == 0)
			{
				// No ColumnAction argument is passed for this definition.
				arrayList.Add(new ColumnDefinition(3, StringTable.FieldName20(), StringTable.Title17(), 30, true, true));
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
