/*
 * Describes a report schema over one table: rootGroup with its column definitions, text filters
 * for most columns, a lazily built SchemaTree that every filter and group attaches to, and a
 * shared DetailSchema instance. Static initialization builds the columns first and the filters
 * after them, each filter calling GetSectionItems, which creates the tree from rootGroup on first
 * use. The constructor adds a title group and five StartsWith default groups to SectionItems.
 */
using System.Data;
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
	/// <summary>
	/// GetSectionItems returns the tree and GetSummaryItems the shared instance.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class DetailSchema : ReportBase
	{
		/// <summary>
		/// Created on the first GetSectionItems call, which happens during static initialization
		/// when headerFilter is built.
		/// </summary>
		private static SchemaTree treeCache;
		private NamedGroup phoneGroup;
		private NamedGroup subjectGroup;
		private NamedGroup unitGroup;
		private NamedGroup statusGroup;
		private NamedGroup detailGroup;

		/// <summary>
		/// Must stay above the filter fields: static initializers run in textual order, and the
		/// first filter's GetSectionItems call builds the tree from rootGroup, which would still be
		/// null if the filters came first.
		/// </summary>
		public static TableDefinition rootGroup = new TableDefinition(DatabaseProvider.Connection(), (TableDefinition)null, StringTable.CachedString961(), StringTable.arJ(), StringTable.dcX());
		public static ColumnDefinition lookupBinding = new GuidField(rootGroup, StringTable.bdP());
		/// <summary>
		/// The only column bound through LinkedColumnBinding, with LookupModel.LookupTable as a
		/// second data scope; the others are plain ColumnDefinitions apart from the GuidField
		/// above.
		/// </summary>
		public static ColumnDefinition linkBinding = new LinkedColumnBinding(rootGroup, StringTable.CachedString748(), (IDataScope)LookupModel.LookupTable, StringTable.Bht());
		public static ColumnDefinition headerBinding = new ColumnDefinition(rootGroup, StringTable.Ks(), SqlDbType.Text, 0);
		public static ColumnDefinition subjectBinding = new ColumnDefinition(rootGroup, StringTable.aii(), SqlDbType.Text, 0);
		public static ColumnDefinition numberBinding = new ColumnDefinition(rootGroup, StringTable.Csk(), SqlDbType.Text, 0);
		public static ColumnDefinition statusBinding = new ColumnDefinition(rootGroup, StringTable.LocalText702(), SqlDbType.Text, 0);
		public static ColumnDefinition groupBinding = new ColumnDefinition(rootGroup, StringTable.ain(), SqlDbType.Text, 0);
		public static ColumnDefinition typeBinding = new ColumnDefinition(rootGroup, StringTable.LocalText703(), SqlDbType.Text, 0);
		public static ColumnDefinition regionBinding = new ColumnDefinition(rootGroup, StringTable.bmS(), SqlDbType.Text, 0);
		public static ColumnDefinition sourceBinding = new ColumnDefinition(rootGroup, StringTable.Bew(), SqlDbType.Text, 0);
		public static ColumnDefinition addressBinding = new ColumnDefinition(rootGroup, StringTable.aiK(), SqlDbType.Text, 0);
		public static ColumnDefinition phoneBinding = new ColumnDefinition(rootGroup, StringTable.aij(), SqlDbType.Text, 0);
		public static ColumnDefinition emailBinding = new ColumnDefinition(rootGroup, StringTable.aik(), SqlDbType.Text, 0);
		/// <summary>
		/// quantityBinding and orderBinding are the only Int columns; the rest are Text.
		/// </summary>
		public static ColumnDefinition quantityBinding = new ColumnDefinition(rootGroup, StringTable.aiP(), SqlDbType.Int, 32);
		public static ColumnDefinition unitBinding = new ColumnDefinition(rootGroup, StringTable.aFK(), SqlDbType.Text, 0);
		public static ColumnDefinition kindBinding = new ColumnDefinition(rootGroup, StringTable.ach(), SqlDbType.Text, 0);
		public static ColumnDefinition detailBinding = new ColumnDefinition(rootGroup, StringTable.acI(), SqlDbType.Text, 0);
		public static ColumnDefinition noteBinding = new ColumnDefinition(rootGroup, StringTable.aci(), SqlDbType.Text, 0);
		public static ColumnDefinition firstNameBinding = new ColumnDefinition(rootGroup, StringTable.acJ(), SqlDbType.Text, 0);
		public static ColumnDefinition lastNameBinding = new ColumnDefinition(rootGroup, StringTable.acj(), SqlDbType.Text, 0);
		public static ColumnDefinition middleNameBinding = new ColumnDefinition(rootGroup, StringTable.acK(), SqlDbType.Text, 0);
		public static ColumnDefinition cityBinding = new ColumnDefinition(rootGroup, StringTable.ack(), SqlDbType.Text, 0);
		public static ColumnDefinition streetBinding = new ColumnDefinition(rootGroup, StringTable.acL(), SqlDbType.Text, 0);
		public static ColumnDefinition zipBinding = new ColumnDefinition(rootGroup, StringTable.cBS(), SqlDbType.Text, 0);
		public static ColumnDefinition countryBinding = new ColumnDefinition(rootGroup, StringTable.aiR(), SqlDbType.Text, 0);
		public static ColumnDefinition stateBinding = new ColumnDefinition(rootGroup, StringTable.aiq(), SqlDbType.Text, 0);
		public static ColumnDefinition regionCodeBinding = new ColumnDefinition(rootGroup, StringTable.aiQ(), SqlDbType.Text, 0);
		public static ColumnDefinition orderBinding = new ColumnDefinition(rootGroup, StringTable.bmR(), SqlDbType.Int, 0);
		public static ColumnDefinition refBinding = new ColumnDefinition(rootGroup, StringTable.bmr(), SqlDbType.Text, 0);
		/// <summary>
		/// Nineteen filters, each captioned from the string table; only five of them get a default
		/// group in the constructor.
		/// </summary>
		public static ColumnFilter headerFilter = new ColumnFilter(GetSectionItems(), headerBinding, StringTable.dDQ());
		public static ColumnFilter subjectFilter = new ColumnFilter(GetSectionItems(), subjectBinding, StringTable.dDq());
		public static ColumnFilter numberFilter = new ColumnFilter(GetSectionItems(), numberBinding, StringTable.dDR());
		public static ColumnFilter countryFilter = new ColumnFilter(GetSectionItems(), countryBinding, StringTable.BXD());
		public static ColumnFilter stateFilter = new ColumnFilter(GetSectionItems(), stateBinding, StringTable.dcy());
		public static ColumnFilter regionCodeFilter = new ColumnFilter(GetSectionItems(), regionCodeBinding, StringTable.dcZ());
		public static ColumnFilter kindFilter = new ColumnFilter(GetSectionItems(), kindBinding, StringTable.dDr());
		public static ColumnFilter detailFilter = new ColumnFilter(GetSectionItems(), detailBinding, StringTable.dDS());
		public static ColumnFilter noteFilter = new ColumnFilter(GetSectionItems(), noteBinding, StringTable.dDs());
		public static ColumnFilter lastNameFilter = new ColumnFilter(GetSectionItems(), lastNameBinding, StringTable.Bwe());
		public static ColumnFilter middleNameFilter = new ColumnFilter(GetSectionItems(), middleNameBinding, StringTable.BwE());
		public static ColumnFilter cityFilter = new ColumnFilter(GetSectionItems(), cityBinding, StringTable.BwF());
		public static ColumnFilter statusFilter = new ColumnFilter(GetSectionItems(), statusBinding, StringTable.Bwl());
		public static ColumnFilter groupFilter = new ColumnFilter(GetSectionItems(), groupBinding, StringTable.BwL());
		public static ColumnFilter typeFilter = new ColumnFilter(GetSectionItems(), typeBinding, StringTable.bDX());
		public static ColumnFilter regionFilter = new ColumnFilter(GetSectionItems(), regionBinding, StringTable.BwN());
		public static ColumnFilter sourceFilter = new ColumnFilter(GetSectionItems(), sourceBinding, StringTable.Bwm());
		public static ColumnFilter phoneFilter = new ColumnFilter(GetSectionItems(), phoneBinding, StringTable.Bwp());
		public static ColumnFilter unitFilter = new ColumnFilter(GetSectionItems(), unitBinding, StringTable.dDT());
		private static DetailSchema instance = null;

		/// <summary>
		/// Lazily creates the SchemaTree from rootGroup and returns that same tree on every later
		/// call.
		/// </summary>
		public static SchemaTree GetSectionItems()
		{
			if (treeCache == null)
			{
				treeCache = new SchemaTree((IDataScope)rootGroup);
			}
			return treeCache;
		}

		/// <summary>
		/// Lazily creates one shared DetailSchema; the constructor is public, so separate instances
		/// can still be built.
		/// </summary>
		public static DetailSchema GetSummaryItems()
		{
			if (instance == null)
			{
				instance = new DetailSchema();
			}
			return instance;
		}

		/// <summary>
		/// Each group is a NamedGroup on the shared tree holding one filter node, added to
		/// SectionItems in the order written: title, subject, phone, detail, status, unit.
		/// </summary>
		public DetailSchema()
		{
			TitleSection = new NamedGroup(GetSectionItems(), StringTable.dDt());
			SectionItems.Add(TitleSection);
			subjectGroup = new NamedGroup(GetSectionItems(), StringTable.dDq());
			// Default node matches values starting with StringTable.ao(); the trailing false is
			// passed identically to all five.
			subjectGroup.Items.Add(subjectFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
			SectionItems.Add(subjectGroup);
			phoneGroup = new NamedGroup(GetSectionItems(), StringTable.Bwp());
			phoneGroup.Items.Add(phoneFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
			SectionItems.Add(phoneGroup);
			detailGroup = new NamedGroup(GetSectionItems(), StringTable.dDS());
			detailGroup.Items.Add(detailFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
			SectionItems.Add(detailGroup);
			statusGroup = new NamedGroup(GetSectionItems(), StringTable.Bwl());
			statusGroup.Items.Add(statusFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
			SectionItems.Add(statusGroup);
			unitGroup = new NamedGroup(GetSectionItems(), StringTable.dDU());
			unitGroup.Items.Add(unitFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
			SectionItems.Add(unitGroup);
		}
	}
}
