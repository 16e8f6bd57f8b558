/*
 * Describes a report that spans two tables. HeaderSchema holds the data columns and DetailSchema
 * is the second table, joined through LinkedColumnBinding columns. A further link points to
 * ProfitReport's table. Two SchemaTree objects are built eagerly as static fields: HeaderContext
 * over DetailSchema, and DetailContext over HeaderSchema with HeaderContext passed in. Every
 * filter and group is bound to DetailContext. Unlike the sibling reports, GetSectionItems here
 * returns the lazily built OrderDetail instance, whose constructor sets up eight default groups
 * drawn from a subset of the filters.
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
	public class OrderDetail : ReportBase
	{
		/// <summary>
		/// Both table definitions open their connection through DatabaseProvider while the type
		/// initializes. They must come before the columns and trees that reference them.
		/// </summary>
		public static TableDefinition HeaderSchema = new TableDefinition(DatabaseProvider.Connection(), null, StringTable.tJ(), StringTable.tJ(), StringTable.ddg());

		public static TableDefinition DetailSchema = new TableDefinition(DatabaseProvider.Connection(), null, StringTable.ti(), StringTable.ti(), StringTable.ddH());

		public static ColumnDefinition HeaderKeyColumn = new GuidField(HeaderSchema, StringTable.ClX());

		/// <summary>
		/// This is declared on HeaderSchema but names DetailSchema as its other side, which joins
		/// the two tables.
		/// </summary>
		public static ColumnDefinition HeaderReferenceColumn = new LinkedColumnBinding(HeaderSchema, StringTable.BII(), DetailSchema, StringTable.ddH());

		/// <summary>
		/// Reading ProfitReport.ProfitTable runs ProfitReport's static initialization if it has not
		/// already happened, so OrderDetail's type initialization depends on that class.
		/// </summary>
		public static ColumnDefinition ProductReferenceColumn = new LinkedColumnBinding(HeaderSchema, StringTable.bmN(), ProfitReport.ProfitTable, StringTable.ddh());

		/// <summary>
		/// The column sizes follow a pattern by type: 32 for Int, 64 for Float, 1 for Bit, and 0
		/// for Text and DateTime.
		/// </summary>
		public static ColumnDefinition QuantityColumn = new ColumnDefinition(HeaderSchema, StringTable.akT(), SqlDbType.Int, 32);

		public static ColumnDefinition CodeColumn = new ColumnDefinition(HeaderSchema, StringTable.Ks(), SqlDbType.Text, 0);

		public static ColumnDefinition NoteColumn = new ColumnDefinition(HeaderSchema, StringTable.akY(), SqlDbType.Text, 0);

		public static ColumnDefinition ItemCountColumn = new ColumnDefinition(HeaderSchema, StringTable.akx(), SqlDbType.Int, 32);

		public static ColumnDefinition PriceColumn = new ColumnDefinition(HeaderSchema, StringTable.akz(), SqlDbType.Float, 64);

		public static ColumnDefinition DiscountColumn = new ColumnDefinition(HeaderSchema, StringTable.bLz(), SqlDbType.Float, 64);

		public static ColumnDefinition TaxColumn = new ColumnDefinition(HeaderSchema, StringTable.aLA(), SqlDbType.Float, 64);

		public static ColumnDefinition WeightColumn = new ColumnDefinition(HeaderSchema, StringTable.blA(), SqlDbType.Float, 64);

		public static ColumnDefinition ApprovedColumn = new ColumnDefinition(HeaderSchema, StringTable.DLN(), SqlDbType.Float, 64);

		public static ColumnDefinition ShippedColumn = new ColumnDefinition(HeaderSchema, StringTable.DLQ(), SqlDbType.Bit, 1);

		public static ColumnDefinition PaidColumn = new ColumnDefinition(HeaderSchema, StringTable.DnA(), SqlDbType.Bit, 1);

		public static ColumnDefinition CancelledColumn = new ColumnDefinition(HeaderSchema, StringTable.DLM(), SqlDbType.Bit, 1);

		public static ColumnDefinition ContactColumn = new ColumnDefinition(HeaderSchema, StringTable.aGJ(), SqlDbType.Text, 0);

		public static ColumnDefinition CreatedColumn = new ColumnDefinition(HeaderSchema, StringTable.DLO(), SqlDbType.DateTime, 0);

		public static ColumnDefinition ReturnedColumn = new ColumnDefinition(HeaderSchema, StringTable.DnB(), SqlDbType.Bit, 1);

		public static ColumnDefinition TitleColumn = new ColumnDefinition(HeaderSchema, StringTable.DLP(), SqlDbType.Text, 0);

		public static ColumnDefinition DiscountRateColumn = new ColumnDefinition(HeaderSchema, StringTable.DnC(), SqlDbType.Float, 64);

		public static ColumnDefinition SummaryColumn = new ColumnDefinition(HeaderSchema, StringTable.aky(), SqlDbType.Text, 0);

		public static ColumnDefinition LineCountColumn = new ColumnDefinition(HeaderSchema, StringTable.DnE(), SqlDbType.Int, 32);

		public static ColumnDefinition HoldColumn = new ColumnDefinition(HeaderSchema, StringTable.DnF(), SqlDbType.Bit, 1);

		public static ColumnDefinition RemarkColumn = new ColumnDefinition(HeaderSchema, StringTable.DnG(), SqlDbType.Text, 0);

		public static ColumnDefinition UpdatedColumn = new ColumnDefinition(HeaderSchema, StringTable.DnH(), SqlDbType.DateTime, 0);

		public static ColumnDefinition ClosedColumn = new ColumnDefinition(HeaderSchema, StringTable.DnI(), SqlDbType.Bit, 1);

		public static ColumnDefinition ArchivedColumn = new ColumnDefinition(HeaderSchema, StringTable.DnJ(), SqlDbType.Bit, 1);

		/// <summary>
		/// HeaderContext has to be initialized before DetailContext, which takes it as an argument.
		/// Both must be initialized before the filters that read DetailContext.
		/// </summary>
		public static SchemaTree HeaderContext = new SchemaTree(DetailSchema);

		/// <summary>
		/// Every filter and NamedGroup in this class uses DetailContext, which is built over
		/// HeaderSchema rather than DetailSchema.
		/// </summary>
		public static SchemaTree DetailContext = new SchemaTree(HeaderSchema, HeaderContext, StringTable.cgn());

		/// <summary>
		/// The RangeKind argument differs per numeric filter: Lower here and for ItemCountFilter,
		/// Upper for PriceFilter, and Both for the remaining numeric filters.
		/// </summary>
		public static NumericColumn QuantityFilter = new NumericColumn(DetailContext, QuantityColumn, StringTable.ddI(), NumericColumn.RangeKind.Lower);

		public static ColumnFilter CodeFilter = new ColumnFilter(DetailContext, CodeColumn, StringTable.Bey());

		public static ColumnFilter NoteFilter = new ColumnFilter(DetailContext, NoteColumn, StringTable.ddi());

		public static NumericColumn ItemCountFilter = new NumericColumn(DetailContext, ItemCountColumn, StringTable.ddJ(), NumericColumn.RangeKind.Lower);

		public static NumericColumn PriceFilter = new NumericColumn(DetailContext, PriceColumn, StringTable.Bpq(), NumericColumn.RangeKind.Upper);

		public static NumericColumn DiscountFilter = new NumericColumn(DetailContext, DiscountColumn, StringTable.ddD(), NumericColumn.RangeKind.Both);

		public static NumericColumn TaxFilter = new NumericColumn(DetailContext, TaxColumn, StringTable.ddd(), NumericColumn.RangeKind.Both);

		public static NumericColumn WeightFilter = new NumericColumn(DetailContext, WeightColumn, StringTable.ddE(), NumericColumn.RangeKind.Both);

		public static NumericColumn ActiveFilter = new NumericColumn(DetailContext, ApprovedColumn, StringTable.dDz(), NumericColumn.RangeKind.Both);

		/// <summary>
		/// Bit columns get a ValueCriterion rather than a ColumnFilter or NumericColumn. Their
		/// groups are built with CreatePredicate.
		/// </summary>
		public static ValueCriterion ShippedFilter = new ValueCriterion(DetailContext, ShippedColumn, StringTable.ddj());

		public static ValueCriterion PaidFilter = new ValueCriterion(DetailContext, PaidColumn, StringTable.ddK());

		public static ValueCriterion ApprovedFilter = new ValueCriterion(DetailContext, CancelledColumn, StringTable.dDZ());

		public static ColumnFilter ContactFilter = new ColumnFilter(DetailContext, ContactColumn, StringTable.Bwj());

		public static DateColumn CreatedFilter = new DateColumn(DetailContext, CreatedColumn, StringTable.ddk());

		public static ValueCriterion ReturnedFilter = new ValueCriterion(DetailContext, ReturnedColumn, StringTable.ddL());

		public static ColumnFilter TitleFilter = new ColumnFilter(DetailContext, TitleColumn, StringTable.ddl());

		public static NumericColumn DiscountRateFilter = new NumericColumn(DetailContext, DiscountRateColumn, StringTable.ddM(), NumericColumn.RangeKind.Both);

		public static ColumnFilter SummaryFilter = new ColumnFilter(DetailContext, SummaryColumn, StringTable.ddm());

		public static ValueCriterion HoldFilter = new ValueCriterion(DetailContext, HoldColumn, StringTable.ddN());

		public static ColumnFilter RemarkFilter = new ColumnFilter(DetailContext, RemarkColumn, StringTable.ddn());

		public static DateColumn UpdatedFilter = new DateColumn(DetailContext, UpdatedColumn, StringTable.dDy());

		public static ValueCriterion ClosedFilter = new ValueCriterion(DetailContext, ClosedColumn, StringTable.ddO());

		public static ValueCriterion ArchivedFilter = new ValueCriterion(DetailContext, ArchivedColumn, StringTable.ddo());

		/// <summary>
		/// Only eight groups exist. Filters such as QuantityFilter, NoteFilter, PriceFilter and the
		/// date filters are defined but not placed in the default layout.
		/// </summary>
		private NamedGroup codeGroup;

		private NamedGroup weightGroup;

		private NamedGroup discountRateGroup;

		private NamedGroup shippedGroup;

		private NamedGroup approvedGroup;

		private NamedGroup paidGroup;

		private NamedGroup discountGroup;

		private NamedGroup archivedGroup;

		/// <summary>
		/// The first call to GetSectionItems creates this and later calls return the same object.
		/// </summary>
		private static OrderDetail instance = null;

		/// <summary>
		/// In this class GetSectionItems returns the report instance, not a SchemaTree. No lazy
		/// tree is needed because the contexts are plain static fields.
		/// </summary>
		[SpecialName]
		public static OrderDetail GetSectionItems()
		{
			if (instance == null)
			{
				instance = new OrderDetail();
			}
			return instance;
		}

		/// <summary>
		/// Because DetailContext is initialized before any instance exists, this constructor does
		/// not depend on the call order of any static method.
		/// </summary>
		public OrderDetail()
		{
			// The title goes into SectionItems first and the groups follow in source order.
			TitleSection = new NamedGroup(DetailContext, StringTable.ddP());
			SectionItems.Add(TitleSection);
			codeGroup = new NamedGroup(DetailContext, StringTable.Bey());
			codeGroup.Items.Add(CodeFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
			SectionItems.Add(codeGroup);
			weightGroup = new NamedGroup(DetailContext, StringTable.ddE());
			// Weight starts as greater than zero. discountRateGroup below uses the same default.
			weightGroup.Items.Add(WeightFilter.CreateRange(CompareOperator.Greater, decimal.Zero, false));
			SectionItems.Add(weightGroup);
			discountRateGroup = new NamedGroup(DetailContext, StringTable.ddp());
			discountRateGroup.Items.Add(DiscountRateFilter.CreateRange(CompareOperator.Greater, decimal.Zero, false));
			SectionItems.Add(discountRateGroup);
			shippedGroup = new NamedGroup(DetailContext, StringTable.ddQ());
			// The shipped, paid and approved groups all pass (true, true). archivedGroup passes
			// (true, false).
			shippedGroup.Items.Add(ShippedFilter.CreatePredicate(true, true));
			SectionItems.Add(shippedGroup);
			paidGroup = new NamedGroup(DetailContext, StringTable.ddq());
			paidGroup.Items.Add(PaidFilter.CreatePredicate(true, true));
			SectionItems.Add(paidGroup);
			approvedGroup = new NamedGroup(DetailContext, StringTable.ddR());
			approvedGroup.Items.Add(ApprovedFilter.CreatePredicate(true, true));
			SectionItems.Add(approvedGroup);
			discountGroup = new NamedGroup(DetailContext, StringTable.ddr());
			// discountGroup holds two items: DiscountFilter below 100000 and DiscountRateFilter
			// equal to zero. Both pass true as the last argument, while every other range item in
			// this class passes false.
			discountGroup.Items.Add(DiscountFilter.CreateRange(CompareOperator.Less, 100000m, true));
			// DiscountRateFilter also produced the node in discountRateGroup, so one filter object
			// supplies nodes to two groups.
			discountGroup.Items.Add(DiscountRateFilter.CreateRange(CompareOperator.Equal, decimal.Zero, true));
			SectionItems.Add(discountGroup);
			archivedGroup = new NamedGroup(DetailContext, StringTable.ddo());
			// The second argument is false here, unlike the other three predicate groups.
			archivedGroup.Items.Add(ArchivedFilter.CreatePredicate(true, false));
			SectionItems.Add(archivedGroup);
		}
	}
}
