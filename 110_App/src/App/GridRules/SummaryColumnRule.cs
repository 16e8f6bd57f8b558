/*
 * Adds one column to SectionKey04 and renames key values in SectionKey16 and SectionKey05.
 * GetItems is the only list with content. Its single entry is the only definition in these rules
 * built with the longer constructor that also takes a SortDirection and a trailing number.
 * MigrateSection handles the two rename sections itself without the base migration and sends every
 * other section to XmlMigration.MigrateSection.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Runtime.InteropServices;
using System.Xml;
using App.Grid;
using App.Resources;
using Dialogs2;
using log4net;
using Microsoft.VisualBasic.CompilerServices;
using Xceed.Grid;

namespace App.GridRules
{
	[ComVisible(true)]
	public class SummaryColumnRule : XmlMigration
	{
		public SummaryColumnRule()
		{
			this.log = LogManager.GetLogger(typeof(SummaryColumnRule));
			this.version = new Version(4, 1, 0, 0);
		}

		public override Hashtable GetItems(string section, bool flag)
		{
			ArrayList arrayList = new ArrayList();

			string text = section;
			string text2 = text;
			if (Operators.CompareString(text2, StringTable.SectionKey04(), false) == 0)
			{
				// The leading number and the trailing number that follows SortDirection.Ascending
				// are both 20.
				arrayList.Add(new ColumnDefinition(20, StringTable.FieldName13(), StringTable.Title13(), 70, true, true, ColumnAction.Add, SortDirection.Ascending, 20));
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

		public override void MigrateSection(string section)
		{
			string text = section;
			string text2 = text;
			// For SectionKey16 the new names are NewFieldName01 to 04, the same targets
			// FieldLabelRule uses for SectionKey04; for SectionKey05 they are NewFieldName05 to
			// 08. Neither branch calls the base migration.
			if (Operators.CompareString(text2, StringTable.SectionKey16(), false) == 0)
			{
				this.RenameField(StringTable.FieldName14(), StringTable.NewFieldName01(), section);
				this.RenameField(StringTable.FieldName05(), StringTable.NewFieldName02(), section);
				this.RenameField(StringTable.FieldName15(), StringTable.NewFieldName03(), section);
				this.RenameField(StringTable.FieldName16(), StringTable.NewFieldName04(), section);
			}
			else if (Operators.CompareString(text2, StringTable.SectionKey05(), false) == 0)
			{
				this.RenameField(StringTable.FieldName04(), StringTable.NewFieldName05(), section);
				this.RenameField(StringTable.FieldName05(), StringTable.NewFieldName06(), section);
				this.RenameField(StringTable.FieldName15(), StringTable.NewFieldName07(), section);
				this.RenameField(StringTable.FieldName16(), StringTable.NewFieldName08(), section);
			}
			else
			{
				base.MigrateSection(section);
			}
		}

		/// <summary>
		/// Same routine as in FieldLabelRule and TotalsColumnRule: each node's key child text is
		/// replaced when it equals oldName exactly, and earlier renames are visible to later calls.
		/// </summary>
		private void RenameField(string oldName, string newName, string section)
		{
			XmlNodeList xmlNodeList = this.SelectNodes(section);
			foreach (XmlNode xmlNode in xmlNodeList)
			{
				XmlNode xmlNode2 = base.SelectChild(xmlNode, StringTable.KeyNodeName());
				if (Operators.CompareString(xmlNode2.InnerText, oldName, false) == 0)
				{
					xmlNode2.InnerText = newName;
				}
			}
		}
	}
}
