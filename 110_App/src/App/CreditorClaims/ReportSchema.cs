/*
 * Three ReportBase schemas follow one pattern: static table and column definitions, a lazily built
 * SchemaTree that filters and groups attach to, and NamedGroups holding one or two filter items.
 * ReportSchema builds text, date and numeric default groups; SectionSchema builds one group per
 * code from 11 to 15. GridSchema is the base of PaymentRules and ClientRules: its BuildRows adds a
 * group per code and level pair, and its AddItem lets subclasses append more. SectionSchema and
 * GridSchema keep an entries list beside SectionItems, and a hidden flag decides which lists a
 * group reaches.
 */
using System;
using System.Collections;
using System.Data;
using AmaCore;
using App.Adapters;
using App.Builders;
using App.Controls2;
using App.Core2;
using App.Data4;
using App.Resources;
using App.Schema;
using Reporting;
using OBVEVO.Domain.Declension;

namespace App.CreditorClaims
{
	/// <summary>
	/// Same lazy-tree and lazy-instance pattern as DetailSchema, with five default groups.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class ReportSchema : ReportBase
	{
		private static SchemaTree treeCache;
		private NamedGroup balanceGroup;
		private NamedGroup reserveGroup;
		private NamedGroup dateGroup;
		private NamedGroup statusGroup;
		private NamedGroup totalGroup;

		public static TableDefinition rootGroup = new TableDefinition(DatabaseProvider.Connection(), (TableDefinition)null, StringTable.arV(), StringTable.arV(), StringTable.dDh());
		public static ColumnDefinition lookupBinding = new GuidField(rootGroup, StringTable.LocalText697());
		public static ColumnDefinition nameBinding = new ColumnDefinition(rootGroup, StringTable.bLJ(), SqlDbType.Text, 0);
		public static ColumnDefinition codeBinding = new ColumnDefinition(rootGroup, StringTable.bLi(), SqlDbType.Text, 0);
		public static ColumnDefinition dateBinding = new ColumnDefinition(rootGroup, StringTable.abB(), SqlDbType.DateTime, 0);
		public static ColumnDefinition countBinding = new ColumnDefinition(rootGroup, StringTable.CachedString16553(), SqlDbType.Int, 0);
		public static ColumnDefinition noteBinding = new ColumnDefinition(rootGroup, StringTable.vY(), SqlDbType.Text, 0);
		/// <summary>
		/// Filters bind as written: balanceFilter to nameBinding, reserveFilter to codeBinding,
		/// statusFilter to noteBinding and totalFilter to countBinding.
		/// </summary>
		public static ColumnFilter balanceFilter = new ColumnFilter(GetSectionItems(), nameBinding, StringTable.dDI());
		public static ColumnFilter reserveFilter = new ColumnFilter(GetSectionItems(), codeBinding, StringTable.Cca());
		public static DateColumn dateFilter = new DateColumn(GetSectionItems(), dateBinding, StringTable.dDi());
		public static NumericColumn totalFilter = new NumericColumn(GetSectionItems(), countBinding, StringTable.dDJ(), NumericColumn.RangeKind.Lower);
		public static ColumnFilter statusFilter = new ColumnFilter(GetSectionItems(), noteBinding, StringTable.dDj());
		private static ReportSchema instance = null;

		public static SchemaTree GetSectionItems()
		{
			if (treeCache == null)
			{
				treeCache = new SchemaTree((IDataScope)rootGroup);
			}
			return treeCache;
		}

		public static ReportSchema GetSummaryItems()
		{
			if (instance == null)
			{
				instance = new ReportSchema();
			}
			return instance;
		}

		public ReportSchema()
		{
			TitleSection = new NamedGroup(GetSectionItems(), StringTable.dDK());
			SectionItems.Add(TitleSection);
			balanceGroup = new NamedGroup(GetSectionItems(), StringTable.dDI());
			balanceGroup.Items.Add(balanceFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
			SectionItems.Add(balanceGroup);
			reserveGroup = new NamedGroup(GetSectionItems(), StringTable.dDk());
			reserveGroup.Items.Add(reserveFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
			SectionItems.Add(reserveGroup);
			dateGroup = new NamedGroup(GetSectionItems(), StringTable.dDi());
			// Dates default to the 7 days up to construction, computed once when the constructor
			// runs.
			dateGroup.Items.Add(dateFilter.CreateFilter(DateMatchMode.Between, DateTime.Now.Subtract(new TimeSpan(7, 0, 0, 0)), DateTime.Now, false));
			SectionItems.Add(dateGroup);
			statusGroup = new NamedGroup(GetSectionItems(), StringTable.dDj());
			// Contains rather than StartsWith, so StringTable.ao() may match anywhere in the note
			// text.
			statusGroup.Items.Add(statusFilter.CreateNode(TextMatchMode.Contains, StringTable.ao(), false));
			SectionItems.Add(statusGroup);
			totalGroup = new NamedGroup(GetSectionItems(), StringTable.dDL());
			// The count filter starts as a Range with zero as its given value.
			totalGroup.Items.Add(totalFilter.CreateRange(CompareOperator.Range, decimal.Zero, false));
			SectionItems.Add(totalGroup);
		}
	}

	/// <summary>
	/// Here GetSectionItems returns the singleton and GetSummaryItems the tree, the reverse of
	/// ReportSchema and DetailSchema.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class SectionSchema : ReportBase
	{
		private static SchemaTree treeCache;
		/// <summary>
		/// Returned by GetEntries: the title and every code group not marked hidden.
		/// </summary>
		protected ArrayList entries;

		public static TableDefinition rootGroup = new TableDefinition(DatabaseProvider.Connection(), (TableDefinition)null, StringTable.dDl(), StringTable.dDl(), StringTable.dDM());
		public static ColumnDefinition lookupBinding = new GuidField(rootGroup, StringTable.LocalText696());
		public static ColumnDefinition codeBinding = new ColumnDefinition(rootGroup, StringTable.dDm(), SqlDbType.SmallInt, 16);
		private static SectionSchema instance = null;
		/// <summary>
		/// Declared after instance and built on the tree from GetSummaryItems; the constructor's
		/// AddCodeGroup calls read it.
		/// </summary>
		public static NumericColumn codeFilter = new NumericColumn(GetSummaryItems(), codeBinding, StringTable.dDN(), NumericColumn.RangeKind.Lower);

		public static SectionSchema GetSectionItems()
		{
			if (instance == null)
			{
				instance = new SectionSchema();
			}
			return instance;
		}

		public static SchemaTree GetSummaryItems()
		{
			if (treeCache == null)
			{
				treeCache = new SchemaTree((IDataScope)rootGroup);
			}
			return treeCache;
		}

		public ArrayList GetEntries()
		{
			return entries;
		}

		/// <summary>
		/// Adds the title plus five code groups to SectionItems, but only the title plus codes 11
		/// to 14 to entries, because code 15 is hidden.
		/// </summary>
		protected SectionSchema()
		{
			entries = new ArrayList();
			TitleSection = new NamedGroup(GetSummaryItems(), StringTable.dDn());
			SectionItems.Add(TitleSection);
			entries.Add(TitleSection);
			this.AddCodeGroup(11, false);
			this.AddCodeGroup(12, false);
			this.AddCodeGroup(13, false);
			this.AddCodeGroup(14, false);
			this.AddCodeGroup(15, true);
		}

		private void AddCodeGroup(int code, bool hidden = false)
		{
			// The checked cast throws OverflowException for a code outside 0 to 255 rather than
			// wrapping. The label comes from TextUtils.DeclineCompoundNumber with level 0 and
			// compound false.
			NamedGroup group = new NamedGroup(GetSummaryItems(), TextUtils.DeclineCompoundNumber(checked((byte)code), 0, false, Padezh.Nominative));
			// The group matches rows whose code column equals the code, for example 13 for
			// AddCodeGroup(13).
			group.Items.Add(codeFilter.CreateRange(CompareOperator.Equal, new decimal(code), true));
			if (!hidden)
			{
				entries.Add(group);
			}
			SectionItems.Add(group);
		}
	}

	/// <summary>
	/// Base grid schema: owns the shared tree, the code and level columns, and the entries list
	/// that GetSummaryItems returns.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class GridSchema : ReportBase
	{
		private static SchemaTree treeCache;
		protected ArrayList entries;

		public static TableDefinition rootGroup = new TableDefinition(DatabaseProvider.Connection(), (TableDefinition)null, StringTable.dDO(), StringTable.dDO(), StringTable.dDo());
		public static ColumnDefinition lookupBinding = new GuidField(rootGroup, StringTable.LocalText696());
		public static ColumnDefinition codeBinding = new ColumnDefinition(rootGroup, StringTable.dDm(), SqlDbType.SmallInt, 16);
		public static ColumnDefinition levelBinding = new ColumnDefinition(rootGroup, StringTable.dDP(), SqlDbType.SmallInt, 16);
		/// <summary>
		/// levelFilter is bound to codeBinding and subLevelFilter to levelBinding; CreateLevelGroup
		/// uses both.
		/// </summary>
		public static NumericColumn levelFilter = new NumericColumn(GetSectionItems(), codeBinding, StringTable.dDN(), NumericColumn.RangeKind.Lower);
		private static NumericColumn subLevelFilter = new NumericColumn(GetSectionItems(), levelBinding, StringTable.dDp(), NumericColumn.RangeKind.Lower);

		/// <summary>
		/// entries must exist before BuildRows or AddItem run; subclass constructor bodies run
		/// after this one, so it is ready for them.
		/// </summary>
		public GridSchema()
		{
			entries = new ArrayList();
		}

		public static SchemaTree GetSectionItems()
		{
			if (treeCache == null)
			{
				treeCache = new SchemaTree((IDataScope)rootGroup);
			}
			return treeCache;
		}

		public ArrayList GetSummaryItems()
		{
			return entries;
		}

		/// <summary>
		/// Adds 24 code and level pairs. All 24 reach entries as compound groups; the 20 not marked
		/// hidden, which is every pair except code 10 levels 1 to 4, also reach SectionItems as
		/// non-compound groups.
		/// </summary>
		protected void BuildRows()
		{
			TitleSection = new NamedGroup(GetSectionItems(), StringTable.dcT());
			SectionItems.Add(TitleSection);
			entries.Add(TitleSection);
			this.AddLevel(1, 1, false);
			this.AddLevel(2, 1, false);
			this.AddLevel(10, 1, true);
			this.AddLevel(10, 2, true);
			this.AddLevel(10, 3, true);
			this.AddLevel(10, 4, true);
			this.AddLevel(3, 1, false);
			this.AddLevel(3, 2, false);
			this.AddLevel(3, 3, false);
			this.AddLevel(3, 4, false);
			this.AddLevel(41, 1, false);
			this.AddLevel(42, 1, false);
			this.AddLevel(43, 1, false);
			this.AddLevel(43, 2, false);
			this.AddLevel(43, 3, false);
			this.AddLevel(43, 4, false);
			this.AddLevel(44, 1, false);
			this.AddLevel(44, 2, false);
			this.AddLevel(44, 3, false);
			this.AddLevel(44, 4, false);
			byte lastCode = 50;
			this.AddLevel(lastCode, 1, false);
			this.AddLevel(lastCode, 2, false);
			this.AddLevel(lastCode, 3, false);
			this.AddLevel(lastCode, 4, false);
		}

		/// <summary>
		/// Builds two separate groups for the same pair, so SectionItems and entries never share a
		/// level group object; only the one in entries is compound.
		/// </summary>
		private void AddLevel(byte code, byte level, bool hidden = false)
		{
			if (!hidden)
			{
				SectionItems.Add(this.CreateLevelGroup(code, level, false));
			}
			entries.Add(this.CreateLevelGroup(code, level, true));
		}

		private NamedGroup CreateLevelGroup(byte code, byte level, bool compound)
		{
			NamedGroup group = new NamedGroup(GetSectionItems(), TextUtils.DeclineCompoundNumber(code, level, compound, Padezh.Nominative));
			// Example: AddLevel(43, 2) yields groups whose code item equals 43 and whose level
			// item equals 2, labelled by DeclineCompoundNumber(43, 2, ...).
			group.Items.Add(levelFilter.CreateRange(CompareOperator.Equal, new decimal((int)code), true));
			group.Items.Add(subLevelFilter.CreateRange(CompareOperator.Equal, new decimal((int)level), true));
			return group;
		}

		/// <summary>
		/// Puts one group object into both SectionItems and entries; subclasses reach it as
		/// base.AddItem because their static AddItem hides it.
		/// </summary>
		protected void AddItem(NamedGroup group)
		{
			SectionItems.Add(group);
			entries.Add(group);
		}
	}
}
