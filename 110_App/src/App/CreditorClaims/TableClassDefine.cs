/*
 * Defines a profit report and the column table it links to, as static schema objects plus a report
 * whose constructor assembles filter sections. ProfitReport declares one table, its columns, and
 * text and value filters, all attached to a SchemaTree created lazily from that table.
 * ProfitColumns describes a second table that ProfitReport's ReportNameColumn links to, and it
 * builds its own SchemaTree with ProfitReport's tree passed in. As a result, static initialization
 * of the two classes depends on each other, and the order of fields in ProfitReport matters.
 */
using System.Data;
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
    public class ProfitReport : ReportBase
    {
        /// <summary>
        /// This field has no initializer. It is filled by the first GetSectionItems call, which
        /// comes either from the static filter fields below or from ProfitColumns' tree
        /// initializer.
        /// </summary>
        private static SchemaTree schemaTree;

        private NamedGroup TimeRange_Yesterday;
        private NamedGroup TimeRange_ThisWeek;
        private NamedGroup TimeRange_ThisSeason;
        private NamedGroup TimeRange_ThisYear;
        private NamedGroup TimeRange_ThisMonth;
        private NamedGroup TimeRange_NearYear;

        /// <summary>
        /// Declared before every column and before any GetSectionItems call, because the tree and
        /// all the columns are built from it. Static fields read before their initializer runs are
        /// still null, so moving this line down would pass null to them.
        /// </summary>
        public static TableDefinition ProfitTable =
            new TableDefinition(DatabaseProvider.Connection, null, StringTable.tg(), StringTable.tg(), StringTable.avC());

        public static V DateRangeColumn = new GuidField(ProfitTable, StringTable.LocalText698());
        /// <summary>
        /// This line links to DetailSchema.rootGroup, and the next line links to
        /// ProfitColumns.ColumnSchema. ProfitColumns' own tree initializer calls
        /// ProfitReport.GetSectionItems, which can build the tree only because ProfitTable is
        /// already set above.
        /// </summary>
        public static V SourceColumn = new LinkedColumnBinding(ProfitTable, StringTable.bdP(), (u)DetailSchema.rootGroup, StringTable.dcX());
        public static V ReportNameColumn = new LinkedColumnBinding(ProfitTable, StringTable.LocalText707(), (u)ProfitColumns.ColumnSchema, StringTable.dcx());
        public static V DescriptionColumn = new V(ProfitTable, StringTable.LocalText704(), SqlDbType.Text, 0);
        public static V CodeColumn = new V(ProfitTable, StringTable.LocalText705(), SqlDbType.Text, 0);
        public static V CategoryColumn = new V(ProfitTable, StringTable.LocalText706(), SqlDbType.Text, 0);
        public static V ActiveColumn = new V(ProfitTable, StringTable.air(), SqlDbType.Bit, 1);
        public static V NotesColumn = new V(ProfitTable, StringTable.LocalText702(), SqlDbType.Text, 0);
        public static V OwnerColumn = new V(ProfitTable, StringTable.ain(), SqlDbType.Text, 0);
        public static V StatusColumn = new V(ProfitTable, StringTable.cBS(), SqlDbType.Text, 0);
        public static V TypeColumn = new V(ProfitTable, StringTable.aiR(), SqlDbType.Text, 0);
        public static V LabelColumn = new V(ProfitTable, StringTable.aiq(), SqlDbType.Text, 0);
        public static V GroupColumn = new V(ProfitTable, StringTable.aiQ(), SqlDbType.Text, 0);
        public static V ClassColumn = new V(ProfitTable, StringTable.ach(), SqlDbType.Text, 0);
        public static V RegionColumn = new V(ProfitTable, StringTable.acI(), SqlDbType.Text, 0);
        public static V AreaColumn = new V(ProfitTable, StringTable.aci(), SqlDbType.Text, 0);
        public static V BranchColumn = new V(ProfitTable, StringTable.acJ(), SqlDbType.Text, 0);
        public static V DepartmentColumn = new V(ProfitTable, StringTable.bMw(), SqlDbType.Text, 0);
        public static V UnitColumn = new V(ProfitTable, StringTable.bMv(), SqlDbType.Text, 0);
        public static V CostCenterColumn = new V(ProfitTable, StringTable.bMW(), SqlDbType.Text, 0);
        public static V ProjectColumn = new V(ProfitTable, StringTable.bMX(), SqlDbType.Text, 0);
        public static V AccountColumn = new V(ProfitTable, StringTable.vw(), SqlDbType.Text, 0);
        public static V PostedColumn = new V(ProfitTable, StringTable.DxE(), SqlDbType.Bit, 0);
        public static V ReferenceColumn = new V(ProfitTable, StringTable.Dxd(), SqlDbType.Text, 0);
        public static V ClosedColumn = new V(ProfitTable, StringTable.dcY(), SqlDbType.Bit, 0);

        /// <summary>
        /// Every filter and criterion in this class is attached to the one tree returned by
        /// GetSectionItems.
        /// </summary>
        public static ColumnFilter DescriptionFilter = new ColumnFilter(GetSectionItems(), DescriptionColumn, StringTable.lI());
        /// <summary>
        /// Uses the same DescriptionColumn as DescriptionFilter but a different caption key, giving
        /// a second, independent filter on that column.
        /// </summary>
        public static ColumnFilter DescriptionDateFilter = new ColumnFilter(GetSectionItems(), DescriptionColumn, StringTable.BwJ());
        public static ColumnFilter TypeFilter = new ColumnFilter(GetSectionItems(), TypeColumn, StringTable.BXD());
        public static ColumnFilter LabelFilter = new ColumnFilter(GetSectionItems(), LabelColumn, StringTable.dcy());

        public static ColumnFilter GroupFilter = new ColumnFilter(GetSectionItems(), GroupColumn, StringTable.dcZ());
        public static ColumnFilter ClassFilter = new ColumnFilter(GetSectionItems(), ClassColumn, StringTable.Bin());
        public static ColumnFilter RegionFilter = new ColumnFilter(GetSectionItems(), RegionColumn, StringTable.BiO());
        public static ColumnFilter AreaFilter = new ColumnFilter(GetSectionItems(), AreaColumn, StringTable.Bio());

        public static ColumnFilter AccountFilter = new ColumnFilter(GetSectionItems(), AccountColumn, StringTable.dcz());
        public static ColumnFilter ReferenceFilter = new ColumnFilter(GetSectionItems(), ReferenceColumn, StringTable.dDA());

        /// <summary>
        /// PostedTotal is bound to ClosedColumn and ClosedTotal to PostedColumn. The constructor
        /// puts PostedTotal under the dDb caption and ClosedTotal under the dDa caption, which is
        /// the same key ClosedTotal carries.
        /// </summary>
        public static ValueCriterion PostedTotal = new ValueCriterion(GetSectionItems(), ClosedColumn, StringTable.CeA(), StringTable.MX());
        public static ValueCriterion ClosedTotal = new ValueCriterion(GetSectionItems(), PostedColumn, StringTable.dDa(), StringTable.MX());


        private static ProfitReport instance = null;

        /// <summary>
        /// Static and marked new, so it hides ReportBase's instance GetSectionItems; ProfitColumns
        /// also calls it during its own static initialization.
        /// </summary>
        public static new SchemaTree GetSectionItems()
        {
            if (schemaTree == null)
            {
                schemaTree = new SchemaTree((u)ProfitTable);
            }
            return schemaTree;
        }

        /// <summary>
        /// Creates one ProfitReport on the first call and returns that same object afterwards; the
        /// public constructor can still create further instances.
        /// </summary>
        public static new ProfitReport GetSummaryItems()
        {
            if (instance == null)
            {
                instance = new ProfitReport();
            }
            return instance;
        }

        /// <summary>
        /// Fills only SectionItems: the title first, then six groups in this order, each holding
        /// one clause or filter. SummaryItems stays empty, and TotalsSection is not assigned here,
        /// so it keeps its default null.
        /// </summary>
        public ProfitReport()
        {
            TitleSection = new NamedGroup(GetSectionItems(), StringTable.dDB());
            SectionItems.Add(TitleSection);

            TimeRange_ThisWeek = new NamedGroup(GetSectionItems(), StringTable.dDb());
            TimeRange_ThisWeek.Items.Add(PostedTotal.CreateClause());
            SectionItems.Add(TimeRange_ThisWeek);

            TimeRange_ThisMonth = new NamedGroup(GetSectionItems(), StringTable.dDa());
            TimeRange_ThisMonth.Items.Add(ClosedTotal.CreatePredicate(true, true));
            SectionItems.Add(TimeRange_ThisMonth);

            TimeRange_Yesterday = new NamedGroup(GetSectionItems(), StringTable.dDC());
            // The text groups match with StartsWith against StringTable.ao(); only the last group
            // uses Contains.
            TimeRange_Yesterday.Items.Add(DescriptionDateFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
            SectionItems.Add(TimeRange_Yesterday);

            // Caption key dcz is the same key AccountFilter carries, so this group and its filter
            // share one caption. Likewise, Bio pairs with AreaFilter and dDA with ReferenceFilter.
            TimeRange_ThisSeason = new NamedGroup(GetSectionItems(), StringTable.dcz());
            TimeRange_ThisSeason.Items.Add(AccountFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
            SectionItems.Add(TimeRange_ThisSeason);

            TimeRange_ThisYear = new NamedGroup(GetSectionItems(), StringTable.Bio());
            TimeRange_ThisYear.Items.Add(AreaFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
            SectionItems.Add(TimeRange_ThisYear);

            TimeRange_NearYear = new NamedGroup(GetSectionItems(), StringTable.dDA());
            // Contains instead of StartsWith, so the value may occur anywhere in the reference
            // text rather than only at its start.
            TimeRange_NearYear.Items.Add(ReferenceFilter.CreateNode(TextMatchMode.Contains, StringTable.ao(), false));
            SectionItems.Add(TimeRange_NearYear);
        }
    }

    /// <summary>
    /// Inherits ReportBase but adds nothing to its lists. Everything here is static schema: one
    /// table, a GUID key, one text column and nine bit columns, with each bit column paired with a
    /// ValueCriterion.
    /// </summary>
    [ComVisible(true)]
    public class ProfitColumns : ReportBase
    {
        /// <summary>
        /// Caption key dcx is the same key that ProfitReport.ReportNameColumn passes when it links
        /// to this table.
        /// </summary>
        public static TableDefinition ColumnSchema
            = new TableDefinition(
                    DatabaseProvider.Connection,
                    null,
                    StringTable.aSM(),
                    StringTable.aSM(),
                    StringTable.dcx()
                    );

        /// <summary>
        /// The key column name LocalText707 matches the column name ProfitReport.ReportNameColumn
        /// uses, which is what ties the two tables together.
        /// </summary>
        public static V PrimaryKeyColumn
            = new GuidField(
                    ColumnSchema,
                    StringTable.LocalText707());


        public static V NameColumn
            = new V(
                    ColumnSchema,
                    StringTable.Ks(),
                    SqlDbType.Text,
                    0);

        public static V IsPostedColumn
            = new V(
                    ColumnSchema,
                    StringTable.CLU(),
                    SqlDbType.Bit,
                    1);

        public static V IsClosedColumn
            = new V(
                    ColumnSchema,
                    StringTable.CLt(),
                    SqlDbType.Bit,
                    1);

        public static V IsLockedColumn = new V(
                ColumnSchema,
                StringTable.DGz(),
                SqlDbType.Bit,
                1);

        public static V IsApprovedColumn
            = new V(
                    ColumnSchema,
                    StringTable.DgA(),
                    SqlDbType.Bit,
                    1);

        public static V IsExportedColumn = new V(
                ColumnSchema,
                StringTable.bTy(),
                SqlDbType.Bit,
                1);

        public static V IsArchivedColumn
            = new V(
                    ColumnSchema,
                    StringTable.bmN(),
                    SqlDbType.Bit,
                    1);

        public static V IsVisibleColumn
            = new V(
                    ColumnSchema,
                    StringTable.Dga(),
                    SqlDbType.Bit,
                    1);

        public static V IsDefaultColumn
            = new V(
                    ColumnSchema,
                    StringTable.DgB(),
                    SqlDbType.Bit,
                    1);

        public static V IsSystemColumn
            = new V(
                    ColumnSchema,
                    StringTable.Dgb(),
                    SqlDbType.Bit,
                    1);

        /// <summary>
        /// Initialized after all the columns but before the filters that take it; moving it below
        /// them would pass them a null tree. It calls ProfitReport.GetSectionItems, which creates
        /// ProfitReport's tree if that does not exist yet.
        /// </summary>
        private static SchemaTree schemaTree
            = new SchemaTree(
                 (u)ColumnSchema,
                 ProfitReport.GetSectionItems(),
                 StringTable.BTJ());

        /// <summary>
        /// This is the only text filter in the class; each bit column gets a ValueCriterion
        /// instead.
        /// </summary>
        public static ColumnFilter NameFilter
            = new ColumnFilter(
                 schemaTree,
                 NameColumn,
                 StringTable.dDc());

        /// <summary>
        /// Uses the three-argument form, whereas ProfitReport's totals also pass StringTable.MX().
        /// </summary>
        public static ValueCriterion IsPostedFilter
            = new ValueCriterion(
                 schemaTree,
                 IsPostedColumn,
                 StringTable.dDD());

        public static ValueCriterion IsClosedFilter
            = new ValueCriterion(
                 schemaTree,
                 IsClosedColumn,
                 StringTable.dDd());

        public static ValueCriterion IsLockedFilter
            = new ValueCriterion(
                 schemaTree,
                 IsLockedColumn,
                 StringTable.dDE());

        public static ValueCriterion IsApprovedFilter
            = new ValueCriterion(
                 schemaTree,
                 IsApprovedColumn,
                 StringTable.dDe());

        public static ValueCriterion IsExportedFilter
            = new ValueCriterion(
                 schemaTree,
                 IsExportedColumn,
                 StringTable.dDF());

        public static ValueCriterion IsArchivedFilter
            = new ValueCriterion(
                 schemaTree,
                 IsArchivedColumn,
                 StringTable.dDf());

        public static ValueCriterion IsVisibleFilter
            = new ValueCriterion(
                 schemaTree,
                 IsVisibleColumn,
                 StringTable.dDG());

        public static ValueCriterion IsDefaultFilter
            = new ValueCriterion(
                 schemaTree,
                 IsDefaultColumn,
                 StringTable.dDg());

        public static ValueCriterion IsSystemFilter
            = new ValueCriterion(
                 schemaTree,
                 IsSystemColumn,
                 StringTable.dDH());

        public ProfitColumns()
        {
        }
    }

}
