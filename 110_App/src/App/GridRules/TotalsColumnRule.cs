/*
 * Renames one key value in each of two sections to the same new name and supplies a single Add
 * definition from LoadRecord for SectionKey13. For SectionKey16 the rename replaces the base
 * migration; for SectionKey13 it runs just before the base migration. Other sections get only the
 * base migration. GetItems and GetIgnoredNames are always empty.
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
	public class TotalsColumnRule : XmlMigration
	{
		public TotalsColumnRule()
		{
			this.log = LogManager.GetLogger(typeof(TotalsColumnRule));
			this.version = new Version(3, 30, 0, 0);
		}

		public override Hashtable GetItems(string section, bool flag)
		{
			ArrayList arrayList = new ArrayList();
			return base.ToHashtable(arrayList);
		}

		public override Hashtable LoadRecord(string section)
		{
			ArrayList arrayList = new ArrayList();
			string text = section;
			string text2 = text;
			if (Operators.CompareString(text2, StringTable.SectionKey13(), false) == 0)
			{
				// Only LoadRecord has content here, for the same section whose MigrateSection also
				// runs a rename.
				arrayList.Add(new ColumnDefinition(1, StringTable.FieldName11(), StringTable.Title12(), 200, true, true, ColumnAction.Add));
			}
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
			if (Operators.CompareString(text2, StringTable.SectionKey16(), false) == 0)
			{
				// FieldName10 here and FieldName12 in SectionKey13 both end up as the same
				// GetCachedString18375 value.
				this.RenameField(StringTable.FieldName10(), StringTable.GetCachedString18375(), section);
			}
			else if (Operators.CompareString(text2, StringTable.SectionKey13(), false) == 0)
			{
				this.RenameField(StringTable.FieldName12(), StringTable.GetCachedString18375(), section);
				// The rename precedes the base call, so the base step works on a section whose key
				// already carries the new name.
				base.MigrateSection(section);
			}
			else
			{
				base.MigrateSection(section);
			}
		}

		/// <summary>
		/// Nodes whose key child text differs from oldName, compared case-sensitively, are left as
		/// they are.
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
