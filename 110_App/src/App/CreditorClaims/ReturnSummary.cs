/*
 * Defines a report over one table built from the same StringTable calls as InventoryStatus for the
 * table name and columns, except for the last TableDefinition argument. Four of its eight columns
 * get filters. Static initializers run in textual order, and the first filter creates the shared
 * SchemaTree through GetSectionItems. GetSummaryItems returns one lazily built instance, whose
 * constructor adds a title and one default group per filter.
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
	public class ReturnSummary : ReportBase
	{
		/// <summary>
		/// Schema has to precede the filters. GetSectionItems passes it to SchemaTree during their
		/// initialization.
		/// </summary>
		public static TableDefinition Schema = new TableDefinition(DatabaseProvider.Connection(), null, StringTable.tK(), StringTable.tK(), StringTable.bLE());

		public static ColumnDefinition IdColumn = new GuidField(Schema, StringTable.alK());

		public static ColumnDefinition NameColumn = new ColumnDefinition(Schema, StringTable.abA(), SqlDbType.Text, 0);

		public static ColumnDefinition CodeColumn = new ColumnDefinition(Schema, StringTable.bLc(), SqlDbType.Text, 0);

		public static ColumnDefinition DateColumn = new ColumnDefinition(Schema, StringTable.abB(), SqlDbType.DateTime, 0);

		public static ColumnDefinition NoteColumn = new ColumnDefinition(Schema, StringTable.DdS(), SqlDbType.Text, 0);

		public static ColumnDefinition QuantityColumn = new ColumnDefinition(Schema, StringTable.ctH(), SqlDbType.Int, 32);

		public static ColumnDefinition WeightColumn = new ColumnDefinition(Schema, StringTable.aJi(), SqlDbType.Float, 64);

		public static ColumnDefinition RegionColumn = new ColumnDefinition(Schema, StringTable.vY(), SqlDbType.Text, 0);

		/// <summary>
		/// The first GetSectionItems call happens here and creates the tree that the other three
		/// filters share.
		/// </summary>
		public static ColumnFilter NameFilter = new ColumnFilter(GetSectionItems(), NameColumn, StringTable.ddv());

		public static ColumnFilter CodeFilter = new ColumnFilter(GetSectionItems(), CodeColumn, StringTable.Bey());

		public static DateColumn DateFilter = new DateColumn(GetSectionItems(), DateColumn, StringTable.ddW());

		public static ColumnFilter RegionFilter = new ColumnFilter(GetSectionItems(), RegionColumn, StringTable.dDj());

		/// <summary>
		/// This field has no initializer, so the tree created above is kept when its declaration is
		/// reached.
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

		private NamedGroup regionGroup;

		/// <summary>
		/// The first call to GetSummaryItems creates this instance and later calls return it.
		/// </summary>
		private static ReturnSummary instance = null;

		[SpecialName]
		public static ReturnSummary GetSummaryItems()
		{
			if (instance == null)
			{
				instance = new ReturnSummary();
			}
			return instance;
		}

		/// <summary>
		/// The title comes first in SectionItems, followed by the name, code, date and region
		/// groups in that order.
		/// </summary>
		public ReturnSummary()
		{
			TitleSection = new NamedGroup(GetSectionItems(), StringTable.ddw());
			SectionItems.Add(TitleSection);
			nameGroup = new NamedGroup(GetSectionItems(), StringTable.ddv());
			nameGroup.Items.Add(NameFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
			SectionItems.Add(nameGroup);
			codeGroup = new NamedGroup(GetSectionItems(), StringTable.Bey());
			codeGroup.Items.Add(CodeFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
			SectionItems.Add(codeGroup);
			dateGroup = new NamedGroup(GetSectionItems(), StringTable.ddW());
			// The default window is the seven days before construction. It is computed once, so
			// the shared instance keeps that range.
			dateGroup.Items.Add(DateFilter.CreateFilter(DateMatchMode.Between, DateTime.Now.Subtract(new TimeSpan(7, 0, 0, 0)), DateTime.Now, false));
			SectionItems.Add(dateGroup);
			regionGroup = new NamedGroup(GetSectionItems(), StringTable.dDj());
			// Region uses Contains, while name and code use StartsWith.
			regionGroup.Items.Add(RegionFilter.CreateNode(TextMatchMode.Contains, StringTable.ao(), false));
			SectionItems.Add(regionGroup);
		}
	}
}
