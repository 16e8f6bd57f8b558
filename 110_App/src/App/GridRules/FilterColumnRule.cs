/*
 * For SectionKey01 and SectionKey02, runs the base section migration and then rewrites the
 * position and width of existing column nodes from its LoadRecord definitions. GetItems supplies
 * one Replace definition and LoadRecord two for those sections. Other sections get empty tables
 * and only the base migration. ApplyColumnLayout looks definitions up by the text of each node's
 * key child, so it touches only nodes whose key matches an entry in that table.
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

namespace App.GridRules
{
	[ComVisible(true)]
	public class FilterColumnRule : XmlMigration
	{
		public FilterColumnRule()
		{
			this.log = LogManager.GetLogger(typeof(FilterColumnRule));
			this.version = new Version(3, 23, 0, 0);
		}

		public override void MigrateSection(string section)
		{
			// The base migration comes first, so the layout overwrite below applies to the nodes
			// as the base step left them.
			base.MigrateSection(section);

			string text = section;
			string text2 = text;
			if (Operators.CompareString(text2, StringTable.SectionKey01(), false) == 0 || Operators.CompareString(text2, StringTable.SectionKey02(), false) == 0)
			{
				this.ApplyColumnLayout(section);
			}
		}

		public override Hashtable GetItems(string section, bool flag)
		{
			ArrayList arrayList = new ArrayList();
			string text = section;
			string text2 = text;
			if (Operators.CompareString(text2, StringTable.SectionKey01(), false) == 0 || Operators.CompareString(text2, StringTable.SectionKey02(), false) == 0)
			{
				arrayList.Add(new ColumnDefinition(13, StringTable.FieldName01(), StringTable.Title01(), 30, true, true, ColumnAction.Replace));
			}
			return base.ToHashtable(arrayList);
		}

		public override Hashtable LoadRecord(string section)
		{
			ArrayList arrayList = new ArrayList();
			string text = section;
			string text2 = text;
			if (Operators.CompareString(text2, StringTable.SectionKey01(), false) == 0 || Operators.CompareString(text2, StringTable.SectionKey02(), false) == 0)
			{
				arrayList.Add(new ColumnDefinition(16, StringTable.FieldName02(), StringTable.Title02(), 50, true, true, ColumnAction.Replace));
				// Built without a leading number, unlike every other definition in these rules.
				arrayList.Add(new ColumnDefinition(StringTable.FieldName03(), StringTable.Title03(), 80, true, true, ColumnAction.Replace));
			}
			return base.ToHashtable(arrayList);
		}

		/// <summary>
		/// Walks every node of the section. For a node whose key text is in the LoadRecord table,
		/// it writes the entry's Position into the position child and its Width into the width
		/// child, each formatted with Conversions.ToString. If either child is missing, that write
		/// is skipped.
		/// </summary>
		private void ApplyColumnLayout(string section)
		{
			XmlNodeList xmlNodeList = base.SelectNodes(section);
			Hashtable hashtable = this.LoadRecord(section);
			foreach (XmlNode xmlNode in xmlNodeList)
			{
				XmlNode xmlNode2 = base.SelectChild(xmlNode, StringTable.KeyNodeName());
				XmlNode xmlNode3 = base.SelectChild(xmlNode, StringTable.PositionNodeName());
				XmlNode xmlNode4 = base.SelectChild(xmlNode, StringTable.WidthNodeName());
				if (hashtable.ContainsKey(xmlNode2.InnerText))
				{
					ColumnDefinition v = (ColumnDefinition)hashtable[xmlNode2.InnerText];
					ColumnDefinition v2 = v;
					// A negative Position leaves the stored position untouched while the width is
					// still written. For example, an entry with Position 16 and Width 50 sets the
					// texts to "16" and "50", and one with Position -1 and Width 80 changes only
					// the width, to "80".
					if (xmlNode3 != null && v.Position >= 0)
					{
						xmlNode3.InnerText = Conversions.ToString(v2.Position);
					}
					if (xmlNode4 != null)
					{
						xmlNode4.InnerText = Conversions.ToString(v2.Width);
					}
				}
			}
		}

		public override StringCollection GetIgnoredNames(string section)
		{
			return new StringCollection();
		}
	}
}
