/*
 * Defines a report over one table: a TableDefinition with eight columns, one filter for each of
 * six of those columns, and a default layout of filter groups. Static fields initialize in textual
 * order. The first filter initializer to call GetSectionItems creates the shared SchemaTree, so
 * every filter and group in the class works against that one tree. GetSummaryItems hands out a
 * single lazily built InventoryStatus. Its constructor places a title section followed by one
 * pre-set group per filter.
 */
using System;
using System.CodeDom.Compiler;
using System.Data;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using App.Adapters;
using App.Builders;
using App.Controls2;
using App.Core2;
using App.Data4;
using App.Resources;
using App.Schema;
using Reporting;

namespace App.CreditorClaims
{
	[ComVisible(true)]
	public class InventoryStatus : ReportBase
	{
		/// <summary>
		/// Schema has to stay above every filter. Each filter initializer calls GetSectionItems,
		/// which builds the tree from Schema, so declaring Schema lower would give SchemaTree a
		/// null table.
		/// </summary>
		public static TableDefinition Schema = new TableDefinition(DatabaseProvider.Connection(), null, StringTable.tK(), StringTable.tK(), StringTable.ddS());

		public static ColumnDefinition IdColumn = new GuidField(Schema, StringTable.alK());

		public static ColumnDefinition NameColumn = new ColumnDefinition(Schema, StringTable.abA(), SqlDbType.Text, 0);

		public static ColumnDefinition CodeColumn = new ColumnDefinition(Schema, StringTable.bLc(), SqlDbType.Text, 0);

		public static ColumnDefinition DateColumn = new ColumnDefinition(Schema, StringTable.abB(), SqlDbType.DateTime, 0);

		public static ColumnDefinition NoteColumn = new ColumnDefinition(Schema, StringTable.DdS(), SqlDbType.Text, 0);

		public static ColumnDefinition QuantityColumn = new ColumnDefinition(Schema, StringTable.ctH(), SqlDbType.Int, 32);

		public static ColumnDefinition WeightColumn = new ColumnDefinition(Schema, StringTable.aJi(), SqlDbType.Float, 64);

		public static ColumnDefinition LocationColumn = new ColumnDefinition(Schema, StringTable.vY(), SqlDbType.Text, 0);

		/// <summary>
		/// This is the first call to GetSectionItems during type initialization, so it creates
		/// schemaTree. The five filters after it receive that same tree.
		/// </summary>
		public static ColumnFilter NameFilter = new ColumnFilter(GetSectionItems(), NameColumn, StringTable.dda());

		public static ColumnFilter CodeFilter = new ColumnFilter(GetSectionItems(), CodeColumn, StringTable.dds());

		public static DateColumn DateFilter = new DateColumn(GetSectionItems(), DateColumn, StringTable.ddA());

		public static ColumnFilter NoteFilter = new ColumnFilter(GetSectionItems(), NoteColumn, StringTable.avc());

		public static NumericColumn QuantityFilter = new NumericColumn(GetSectionItems(), WeightColumn, StringTable.Bco(), NumericColumn.RangeKind.Both);

		public static ColumnFilter LocationFilter = new ColumnFilter(GetSectionItems(), LocationColumn, StringTable.dDj());

		/// <summary>
		/// This field has no initializer, so reaching its declaration does not replace the tree
		/// that the filter initializers above have already stored.
		/// </summary>
		private static SchemaTree schemaTree;

		[SpecialName]
		public static SchemaTree GetSectionItems()
		{
			if (schemaTree == null)
			{
				schemaTree = new SchemaTree(Schema);
			}
			return schemaTree;
		}

		private NamedGroup nameGroup;

		private NamedGroup codeGroup;

		private NamedGroup dateGroup;

		private NamedGroup noteGroup;

		private NamedGroup quantityGroup;

		private NamedGroup locationGroup;

		/// <summary>
		/// The first call to GetSummaryItems creates this instance and later calls return it. The
		/// constructor is public, so other instances can still be created directly.
		/// </summary>
		private static InventoryStatus instance = null;

		[SpecialName]
		public static InventoryStatus GetSummaryItems()
		{
			if (instance == null)
			{
				instance = new InventoryStatus();
			}
			return instance;
		}

		/// <summary>
		/// TitleSection is added first and each group after it in source order. That order is the
		/// order of SectionItems.
		/// </summary>
		public InventoryStatus()
		{
			TitleSection = new NamedGroup(GetSectionItems(), StringTable.ddT());
			SectionItems.Add(TitleSection);
			nameGroup = new NamedGroup(GetSectionItems(), StringTable.dda());
			nameGroup.Items.Add(NameFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
			SectionItems.Add(nameGroup);
			codeGroup = new NamedGroup(GetSectionItems(), StringTable.dds());
			codeGroup.Items.Add(CodeFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
			SectionItems.Add(codeGroup);
			dateGroup = new NamedGroup(GetSectionItems(), StringTable.ddA());
			// The default range covers the seven days up to construction time. For example, if the
			// instance is built at 12:00, the range runs from 12:00 seven days earlier to 12:00.
			// The shared instance keeps those values.
			dateGroup.Items.Add(DateFilter.CreateFilter(DateMatchMode.Between, DateTime.Now.Subtract(new TimeSpan(7, 0, 0, 0)), DateTime.Now, false));
			SectionItems.Add(dateGroup);
			noteGroup = new NamedGroup(GetSectionItems(), StringTable.avc());
			noteGroup.Items.Add(NoteFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
			SectionItems.Add(noteGroup);
			quantityGroup = new NamedGroup(GetSectionItems(), StringTable.Bco());
			// This group starts with a greater-than-zero comparison rather than an empty text
			// match.
			quantityGroup.Items.Add(QuantityFilter.CreateRange(CompareOperator.Greater, decimal.Zero, false));
			SectionItems.Add(quantityGroup);
			locationGroup = new NamedGroup(GetSectionItems(), StringTable.dDj());
			// Location matches with Contains, while the other text groups in this class use
			// StartsWith.
			locationGroup.Items.Add(LocationFilter.CreateNode(TextMatchMode.Contains, StringTable.ao(), false));
			SectionItems.Add(locationGroup);
		}
	}
}
