/*
 * Defines a report over one table with eight columns and seven filters. Static initializers run
 * top to bottom. The first filter initializer creates the shared SchemaTree through
 * GetSectionItems, which then serves every later filter and group. GetSummaryItems hands out one
 * lazily built PurchaseSummary. Its constructor places a title and four default groups: code,
 * weight, region and reference.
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
	public class PurchaseSummary : ReportBase
	{
		/// <summary>
		/// Schema must be declared above the filters, because GetSectionItems builds the tree from
		/// it while they are initializing. A later position would pass null to SchemaTree.
		/// </summary>
		public static TableDefinition Schema = new TableDefinition(DatabaseProvider.Connection(), null, StringTable.tn(), StringTable.tn(), StringTable.ddC());

		public static ColumnDefinition IdColumn = new GuidField(Schema, StringTable.bLB());

		public static ColumnDefinition QuantityColumn = new ColumnDefinition(Schema, StringTable.bLu(), SqlDbType.Int, 32);

		public static ColumnDefinition CodeColumn = new ColumnDefinition(Schema, StringTable.bLV(), SqlDbType.Text, 0);

		public static ColumnDefinition WeightColumn = new ColumnDefinition(Schema, StringTable.DMl(), SqlDbType.Float, 64);

		public static ColumnDefinition HeightColumn = new ColumnDefinition(Schema, StringTable.DMm(), SqlDbType.Float, 64);

		public static ColumnDefinition LengthColumn = new ColumnDefinition(Schema, StringTable.bLW(), SqlDbType.Float, 64);

		public static ColumnDefinition RegionColumn = new ColumnDefinition(Schema, StringTable.bLv(), SqlDbType.Text, 0);

		public static ColumnDefinition ReferenceColumn = new ColumnDefinition(Schema, StringTable.bLw(), SqlDbType.Text, 0);

		/// <summary>
		/// This first GetSectionItems call creates schemaTree. All six filters below reuse it.
		/// </summary>
		public static NumericColumn QuantityFilter = new NumericColumn(GetSectionItems(), QuantityColumn, StringTable.BiM(), NumericColumn.RangeKind.Lower);

		public static ColumnFilter CodeFilter = new ColumnFilter(GetSectionItems(), CodeColumn, StringTable.ddc());

		public static NumericColumn WeightFilter = new NumericColumn(GetSectionItems(), WeightColumn, StringTable.ddD(), NumericColumn.RangeKind.Both);

		public static NumericColumn HeightFilter = new NumericColumn(GetSectionItems(), HeightColumn, StringTable.ddd(), NumericColumn.RangeKind.Both);

		public static NumericColumn LengthFilter = new NumericColumn(GetSectionItems(), LengthColumn, StringTable.ddE(), NumericColumn.RangeKind.Both);

		public static ColumnFilter RegionFilter = new ColumnFilter(GetSectionItems(), RegionColumn, StringTable.dde());

		public static ColumnFilter ReferenceFilter = new ColumnFilter(GetSectionItems(), ReferenceColumn, StringTable.ddF());

		/// <summary>
		/// Without an initializer, this declaration does not reset the tree that the filter
		/// initializers above already stored.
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

		private NamedGroup codeGroup;

		private NamedGroup weightGroup;

		private NamedGroup regionGroup;

		private NamedGroup referenceGroup;

		/// <summary>
		/// The first call to GetSummaryItems creates this instance and later calls return it.
		/// </summary>
		private static PurchaseSummary instance = null;

		[SpecialName]
		public static PurchaseSummary GetSummaryItems()
		{
			if (instance == null)
			{
				instance = new PurchaseSummary();
			}
			return instance;
		}

		/// <summary>
		/// Quantity, height and length filters exist but get no group, so only four groups follow
		/// the title, in source order.
		/// </summary>
		public PurchaseSummary()
		{
			TitleSection = new NamedGroup(GetSectionItems(), StringTable.ddf());
			SectionItems.Add(TitleSection);
			codeGroup = new NamedGroup(GetSectionItems(), StringTable.ddc());
			codeGroup.Items.Add(CodeFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
			SectionItems.Add(codeGroup);
			weightGroup = new NamedGroup(GetSectionItems(), StringTable.ddD());
			// Weight starts as greater than zero. The three text groups start as StartsWith
			// matches.
			weightGroup.Items.Add(WeightFilter.CreateRange(CompareOperator.Greater, decimal.Zero, false));
			SectionItems.Add(weightGroup);
			regionGroup = new NamedGroup(GetSectionItems(), StringTable.ddG());
			regionGroup.Items.Add(RegionFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
			SectionItems.Add(regionGroup);
			referenceGroup = new NamedGroup(GetSectionItems(), StringTable.ddF());
			referenceGroup.Items.Add(ReferenceFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
			SectionItems.Add(referenceGroup);
		}
	}
}
