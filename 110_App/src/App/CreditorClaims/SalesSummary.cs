/*
 * Defines a report over one wide table with nineteen columns and seventeen filters. Every column
 * except IdColumn and StatusColumn gets a filter. Static fields initialize in textual order, and
 * the first filter creates the shared SchemaTree through GetSectionItems, which then serves every
 * filter and group. GetSummaryItems returns one lazily built SalesSummary. Its constructor places
 * a title and four default groups: customer name, price, order date and ship date.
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
	public class SalesSummary : ReportBase
	{
		/// <summary>
		/// Schema must stay above the filters, because GetSectionItems builds the tree from it
		/// while they initialize. Otherwise SchemaTree would receive null.
		/// </summary>
		public static TableDefinition Schema = new TableDefinition(DatabaseProvider.Connection(), null, StringTable.tN(), StringTable.tN(), StringTable.dDu());

		public static ColumnDefinition IdColumn = new GuidField(Schema, StringTable.bLB());

		public static ColumnDefinition QuantityColumn = new ColumnDefinition(Schema, StringTable.bLo(), SqlDbType.Int, 32);

		public static ColumnDefinition CustomerNameColumn = new ColumnDefinition(Schema, StringTable.bLP(), SqlDbType.Text, 0);

		public static ColumnDefinition CustomerCodeColumn = new ColumnDefinition(Schema, StringTable.bLp(), SqlDbType.Text, 0);

		public static ColumnDefinition PriceColumn = new ColumnDefinition(Schema, StringTable.bLQ(), SqlDbType.Float, 64);

		public static ColumnDefinition OrderDateColumn = new ColumnDefinition(Schema, StringTable.bLR(), SqlDbType.DateTime, 0);

		public static ColumnDefinition DiscountColumn = new ColumnDefinition(Schema, StringTable.DLF(), SqlDbType.Float, 64);

		public static ColumnDefinition NoteColumn = new ColumnDefinition(Schema, StringTable.bLw(), SqlDbType.Text, 0);

		public static ColumnDefinition ShipDateColumn = new ColumnDefinition(Schema, StringTable.DLH(), SqlDbType.DateTime, 0);

		public static ColumnDefinition WeightColumn = new ColumnDefinition(Schema, StringTable.DLG(), SqlDbType.Float, 64);

		public static ColumnDefinition RegionColumn = new ColumnDefinition(Schema, StringTable.DLI(), SqlDbType.Text, 0);

		public static ColumnDefinition DueDateColumn = new ColumnDefinition(Schema, StringTable.DLJ(), SqlDbType.DateTime, 0);

		/// <summary>
		/// StatusColumn is the only TinyInt column here, sized 8. Like IdColumn, it has no filter
		/// in this class.
		/// </summary>
		public static ColumnDefinition StatusColumn = new ColumnDefinition(Schema, StringTable.DLK(), SqlDbType.TinyInt, 8);

		public static ColumnDefinition ReferenceColumn = new ColumnDefinition(Schema, StringTable.LocalText702(), SqlDbType.Text, 0);

		public static ColumnDefinition ContactColumn = new ColumnDefinition(Schema, StringTable.aGJ(), SqlDbType.Text, 0);

		/// <summary>
		/// ActiveColumn is the single Bit column, so its filter below is a ValueCriterion.
		/// </summary>
		public static ColumnDefinition ActiveColumn = new ColumnDefinition(Schema, StringTable.DLM(), SqlDbType.Bit, 1);

		public static ColumnDefinition TaxColumn = new ColumnDefinition(Schema, StringTable.DLN(), SqlDbType.Float, 64);

		public static ColumnDefinition CreatedColumn = new ColumnDefinition(Schema, StringTable.DLO(), SqlDbType.DateTime, 0);

		public static ColumnDefinition TitleColumn = new ColumnDefinition(Schema, StringTable.DLP(), SqlDbType.Text, 0);

		/// <summary>
		/// This first GetSectionItems call creates the shared tree. All later filters and the
		/// constructor's groups reuse it.
		/// </summary>
		public static NumericColumn QuantityFilter = new NumericColumn(GetSectionItems(), QuantityColumn, StringTable.BiM(), NumericColumn.RangeKind.Lower);

		public static ColumnFilter CustomerNameFilter = new ColumnFilter(GetSectionItems(), CustomerNameColumn, StringTable.BPO());

		public static ColumnFilter CustomerCodeFilter = new ColumnFilter(GetSectionItems(), CustomerCodeColumn, StringTable.dDV());

		/// <summary>
		/// The numeric filters differ in RangeKind: QuantityFilter uses Lower, and price, discount,
		/// weight and tax use Both.
		/// </summary>
		public static NumericColumn PriceFilter = new NumericColumn(GetSectionItems(), PriceColumn, StringTable.BPo(), NumericColumn.RangeKind.Both);

		public static DateColumn OrderDateFilter = new DateColumn(GetSectionItems(), OrderDateColumn, StringTable.dDv());

		public static NumericColumn DiscountFilter = new NumericColumn(GetSectionItems(), DiscountColumn, StringTable.dDW(), NumericColumn.RangeKind.Both);

		public static ColumnFilter NoteFilter = new ColumnFilter(GetSectionItems(), NoteColumn, StringTable.dDw());

		public static DateColumn ShipDateFilter = new DateColumn(GetSectionItems(), ShipDateColumn, StringTable.dDX());

		public static NumericColumn WeightFilter = new NumericColumn(GetSectionItems(), WeightColumn, StringTable.dDx(), NumericColumn.RangeKind.Both);

		public static ColumnFilter RegionFilter = new ColumnFilter(GetSectionItems(), RegionColumn, StringTable.dDY());

		public static DateColumn DueDateFilter = new DateColumn(GetSectionItems(), DueDateColumn, StringTable.dDy());

		public static ColumnFilter ReferenceFilter = new ColumnFilter(GetSectionItems(), ReferenceColumn, StringTable.Bwl());

		public static ColumnFilter ContactFilter = new ColumnFilter(GetSectionItems(), ContactColumn, StringTable.dcz());

		public static ValueCriterion ActiveFilter = new ValueCriterion(GetSectionItems(), ActiveColumn, StringTable.dDZ());

		public static NumericColumn TaxFilter = new NumericColumn(GetSectionItems(), TaxColumn, StringTable.dDz(), NumericColumn.RangeKind.Both);

		public static DateColumn CreatedFilter = new DateColumn(GetSectionItems(), CreatedColumn, StringTable.ddA());

		public static ColumnFilter TitleFilter = new ColumnFilter(GetSectionItems(), TitleColumn, StringTable.dda());

		/// <summary>
		/// No initializer is given, so this declaration keeps the tree stored during filter
		/// initialization instead of overwriting it.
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

		private NamedGroup customerNameGroup;

		private NamedGroup priceGroup;

		private NamedGroup orderDateGroup;

		private NamedGroup shipDateGroup;

		/// <summary>
		/// The first call to GetSummaryItems creates this instance and later calls return it.
		/// </summary>
		private static SalesSummary instance = null;

		[SpecialName]
		public static SalesSummary GetSummaryItems()
		{
			if (instance == null)
			{
				instance = new SalesSummary();
			}
			return instance;
		}

		/// <summary>
		/// Only four of the seventeen filters get a default group. They follow the title in source
		/// order.
		/// </summary>
		public SalesSummary()
		{
			TitleSection = new NamedGroup(GetSectionItems(), StringTable.ddB());
			SectionItems.Add(TitleSection);
			customerNameGroup = new NamedGroup(GetSectionItems(), StringTable.BPO());
			customerNameGroup.Items.Add(CustomerNameFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
			SectionItems.Add(customerNameGroup);
			priceGroup = new NamedGroup(GetSectionItems(), StringTable.BPo());
			// Price starts as greater than zero.
			priceGroup.Items.Add(PriceFilter.CreateRange(CompareOperator.Greater, decimal.Zero, false));
			SectionItems.Add(priceGroup);
			orderDateGroup = new NamedGroup(GetSectionItems(), StringTable.dDv());
			// This window is thirty days, where the other reports use seven. For example, if the
			// instance is built at 09:00, the range runs from 09:00 thirty days earlier to 09:00.
			// It is fixed for the shared instance.
			orderDateGroup.Items.Add(OrderDateFilter.CreateFilter(DateMatchMode.Between, DateTime.Now.Subtract(new TimeSpan(30, 0, 0, 0)), DateTime.Now, false));
			SectionItems.Add(orderDateGroup);
			shipDateGroup = new NamedGroup(GetSectionItems(), StringTable.ddb());
			// This group reads DateTime.Now on its own, so its ends can trail the order-date
			// group's by the time between the two calls.
			shipDateGroup.Items.Add(ShipDateFilter.CreateFilter(DateMatchMode.Between, DateTime.Now.Subtract(new TimeSpan(30, 0, 0, 0)), DateTime.Now, false));
			SectionItems.Add(shipDateGroup);
		}
	}
}
