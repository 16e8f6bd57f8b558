/*
 * Defines a report over one table with seven columns and six filters: three text, two date and one
 * region. Static initializers run top to bottom, and the first filter creates the shared
 * SchemaTree through GetSectionItems, which then serves every filter and group. GetSummaryItems
 * returns one lazily built ShipmentLog. Its constructor adds a title and one default group per
 * filter.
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
	public class ShipmentLog : ReportBase
	{
		/// <summary>
		/// Schema has to precede the filters. GetSectionItems hands it to SchemaTree during their
		/// initialization, and a later declaration would pass null.
		/// </summary>
		public static TableDefinition Schema = new TableDefinition(DatabaseProvider.Connection(), null, StringTable.tj(), StringTable.tj(), StringTable.ddt());

		public static ColumnDefinition IdColumn = new GuidField(Schema, StringTable.alK());

		public static ColumnDefinition NameColumn = new ColumnDefinition(Schema, StringTable.abA(), SqlDbType.Text, 0);

		public static ColumnDefinition CodeColumn = new ColumnDefinition(Schema, StringTable.bLI(), SqlDbType.Text, 0);

		public static ColumnDefinition ReferenceColumn = new ColumnDefinition(Schema, StringTable.bLc(), SqlDbType.Text, 0);

		public static ColumnDefinition ShipDateColumn = new ColumnDefinition(Schema, StringTable.abB(), SqlDbType.DateTime, 0);

		public static ColumnDefinition DueDateColumn = new ColumnDefinition(Schema, StringTable.LocalText701(), SqlDbType.DateTime, 0);

		public static ColumnDefinition RegionColumn = new ColumnDefinition(Schema, StringTable.vY(), SqlDbType.Text, 0);

		/// <summary>
		/// This first GetSectionItems call creates the tree that the other five filters share.
		/// </summary>
		public static ColumnFilter NameFilter = new ColumnFilter(GetSectionItems(), NameColumn, StringTable.dDI());

		public static ColumnFilter CodeFilter = new ColumnFilter(GetSectionItems(), CodeColumn, StringTable.ddU());

		public static ColumnFilter ReferenceFilter = new ColumnFilter(GetSectionItems(), ReferenceColumn, StringTable.Cca());

		public static DateColumn ShipDateFilter = new DateColumn(GetSectionItems(), ShipDateColumn, StringTable.dDi());

		public static DateColumn DueDateFilter = new DateColumn(GetSectionItems(), DueDateColumn, StringTable.ddu());

		public static ColumnFilter RegionFilter = new ColumnFilter(GetSectionItems(), RegionColumn, StringTable.dDj());

		/// <summary>
		/// This field has no initializer, so the tree already stored by the filters above survives
		/// its declaration.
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

		private NamedGroup referenceGroup;

		private NamedGroup shipDateGroup;

		private NamedGroup dueDateGroup;

		private NamedGroup regionGroup;

		/// <summary>
		/// The first call to GetSummaryItems creates this instance and later calls return it.
		/// </summary>
		private static ShipmentLog instance = null;

		[SpecialName]
		public static ShipmentLog GetSummaryItems()
		{
			if (instance == null)
			{
				instance = new ShipmentLog();
			}
			return instance;
		}

		/// <summary>
		/// There is one group per filter, added after the title in the order name, code, reference,
		/// ship date, due date and region.
		/// </summary>
		public ShipmentLog()
		{
			TitleSection = new NamedGroup(GetSectionItems(), StringTable.ddV());
			SectionItems.Add(TitleSection);
			nameGroup = new NamedGroup(GetSectionItems(), StringTable.dDI());
			nameGroup.Items.Add(NameFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
			SectionItems.Add(nameGroup);
			codeGroup = new NamedGroup(GetSectionItems(), StringTable.ddU());
			codeGroup.Items.Add(CodeFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
			SectionItems.Add(codeGroup);
			referenceGroup = new NamedGroup(GetSectionItems(), StringTable.dDk());
			referenceGroup.Items.Add(ReferenceFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
			SectionItems.Add(referenceGroup);
			shipDateGroup = new NamedGroup(GetSectionItems(), StringTable.dDi());
			// Both date groups default to the seven days before construction. Each reads
			// DateTime.Now separately, and the values stay fixed for the shared instance.
			shipDateGroup.Items.Add(ShipDateFilter.CreateFilter(DateMatchMode.Between, DateTime.Now.Subtract(new TimeSpan(7, 0, 0, 0)), DateTime.Now, false));
			SectionItems.Add(shipDateGroup);
			dueDateGroup = new NamedGroup(GetSectionItems(), StringTable.ddu());
			dueDateGroup.Items.Add(DueDateFilter.CreateFilter(DateMatchMode.Between, DateTime.Now.Subtract(new TimeSpan(7, 0, 0, 0)), DateTime.Now, false));
			SectionItems.Add(dueDateGroup);
			regionGroup = new NamedGroup(GetSectionItems(), StringTable.dDj());
			// Region matches with Contains, while the other three text groups use StartsWith.
			regionGroup.Items.Add(RegionFilter.CreateNode(TextMatchMode.Contains, StringTable.ao(), false));
			SectionItems.Add(regionGroup);
		}
	}
}
