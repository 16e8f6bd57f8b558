/*
 * Renames key values inside two grid sections of an XML layout as an XmlMigration step.
 * MigrateSection dispatches on the section name: for SectionKey04 and SectionKey03 it rewrites
 * four key names through RenameField and skips the base migration. Every other section goes to
 * XmlMigration.MigrateSection. GetItems, LoadRecord and GetIgnoredNames contribute nothing and
 * return empty collections for every section.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Runtime.InteropServices;
using System.Xml;
using App.Resources;
using Dialogs2;
using log4net;
using Microsoft.VisualBasic.CompilerServices;

namespace App.Formats2
{
	[ComVisible(true)]
	public class FieldLabelRule : XmlMigration
	{
		public FieldLabelRule()
		{
			this.log = LogManager.GetLogger(typeof(FieldLabelRule));
			this.version = new Version(5, 1, 0, 0);
		}

		public override Hashtable GetItems(string section, bool flag)
		{
			ArrayList arrayList = new ArrayList();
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
			// Section names are compared case-sensitively, with a binary comparison.
			if (Operators.CompareString(text2, StringTable.SectionKey04(), false) == 0)
			{
				// The two sections differ only in the first old name, FieldName14 here against
				// FieldName04 below; the last three renames are the same in both.
				this.RenameField(StringTable.FieldName14(), StringTable.NewFieldName01(), section);
				this.RenameField(StringTable.FieldName05(), StringTable.NewFieldName02(), section);
				this.RenameField(StringTable.FieldName15(), StringTable.NewFieldName03(), section);
				this.RenameField(StringTable.FieldName16(), StringTable.NewFieldName04(), section);
			}
			else
			{
				if (Operators.CompareString(text2, StringTable.SectionKey03(), false) == 0)
				{
					this.RenameField(StringTable.FieldName04(), StringTable.NewFieldName01(), section);
					this.RenameField(StringTable.FieldName05(), StringTable.NewFieldName02(), section);
					this.RenameField(StringTable.FieldName15(), StringTable.NewFieldName03(), section);
					this.RenameField(StringTable.FieldName16(), StringTable.NewFieldName04(), section);
					return;
				}
				base.MigrateSection(section);
			}
		}

		/// <summary>
		/// Scans every node SelectNodes returns for the section and replaces the text of its key
		/// child when it equals oldName exactly; other nodes are left alone. The calls run one
		/// after another over the same nodes, so a name written by one call can be matched by a
		/// later one.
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
