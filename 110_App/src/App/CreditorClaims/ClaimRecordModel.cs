/*
 * Builds a report filter model over a second claim table with ten filter groups: text filters, two
 * date ranges, a bit-column criterion, a named clause and an enum-backed parameter. Static columns
 * and filters are created in textual order, so RecordTable exists before the first filter calls
 * GetSectionItems, which builds the shared SchemaTree from it. The constructor adds TitleSection
 * first and then each group in a fixed order, each holding one default node from its filter.
 * GetSummaryItems caches a single instance, so its date windows are taken from the moment it is
 * first built.
 */
using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Data;
using Npgsql;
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
    public class ClaimRecordModel : ReportBase
    {
        /// <summary>
        /// Lazily created schema tree that all static filters and every group in the constructor
        /// attach to; it is separate from ClaimQueryModel's tree because each class has its own
        /// static field.
        /// </summary>
        private static SchemaTree _tmp;
        /// <summary>
        /// Each of these groups holds one filter node and is added to SectionItems in the order
        /// declared here.
        /// </summary>
        private NamedGroup p_ItemListCreditorClaimByZoneByStatusAllowdUpdateForBackgroundTasks;
        private NamedGroup p_ItemListCreditorClaimByZoneByLastChangeAllowdUpdateForBackgroundTasks;
        private NamedGroup p_ItemListCreditorClaimByZoneByLRIAddedDateTimeAllowdUpdateForBackgroundTasks;
        private NamedGroup p_ItemListCreditorClaimByZoneByAddedDateForBackgroundTasks;
        private NamedGroup p_ItemListCreditorClaimByZoneByRILastChangeByRIAddedDateTimeForBackgroundTasks;
        private NamedGroup p_ItemListCreditorClaimByZoneByRIStatusAllowUpdatePacketsForBackgroundTasks;
        private NamedGroup p_ItemListCreditorClaimByZoneByRIForBackgroundTasks;
        private NamedGroup p_ItemListCreditorClaimByZoneNotDeletedForBackgroundTasks;
        private NamedGroup p_ItemListCreditorClaimByZoneByChangedFieldBitAndIsDeletedForBackgroundTasks;
        private NamedGroup p_ItemListCreditorClaimByZoneByChangedFieldBitForBackgroundTasks;
        /// <summary>
        /// Declared before every filter so the static initializer has it ready when GetSectionItems
        /// first runs; a filter moved above it would see it still null.
        /// </summary>
        public static TableDefinition RecordTable = new TableDefinition(DatabaseProvider.Connection(), null, StringTable.tk(), StringTable.tk(), StringTable.bLM());
        public static ColumnDefinition ComputedKeyColumn = new GuidField(RecordTable, StringTable.alK());
        public static ColumnDefinition DescriptionColumn = new ColumnDefinition(RecordTable, StringTable.abA(), System.Data.SqlDbType.Text, 0);
        /// <summary>
        /// StatusColumn below takes the key bLc that ClaimQueryModel uses for its ReferenceColumn,
        /// while ReferenceColumn here uses bLI.
        /// </summary>
        public static ColumnDefinition ReferenceColumn = new ColumnDefinition(RecordTable, StringTable.bLI(), System.Data.SqlDbType.Text, 0);
        public static ColumnDefinition StatusColumn = new ColumnDefinition(RecordTable, StringTable.bLc(), System.Data.SqlDbType.Text, 0);
        public static ColumnDefinition CreatedColumn = new ColumnDefinition(RecordTable, StringTable.abB(), System.Data.SqlDbType.DateTime, 0);
        /// <summary>
        /// UpdatedColumn feeds the second date range; CreatedColumn uses the same abB key as
        /// ClaimQueryModel's DateColumn.
        /// </summary>
        public static ColumnDefinition UpdatedColumn = new ColumnDefinition(RecordTable, StringTable.LocalText701(), System.Data.SqlDbType.DateTime, 0);
        public static ColumnDefinition NoteColumn = new ColumnDefinition(RecordTable, StringTable.bmG(), System.Data.SqlDbType.Text, 0);
        public static ColumnDefinition CodeColumn = new ColumnDefinition(RecordTable, StringTable.vY(), System.Data.SqlDbType.Text, 0);
        /// <summary>
        /// Bit column with size 1; FlagFilter reads it as a value criterion rather than a text
        /// match.
        /// </summary>
        public static ColumnDefinition FlagColumn = new ColumnDefinition(RecordTable, StringTable.DEC(), System.Data.SqlDbType.Bit, 1);
        public static ColumnDefinition StateColumn = new ColumnDefinition(RecordTable, StringTable.Dsw(), System.Data.SqlDbType.SmallInt, 0);
        public static ColumnFilter DescriptionFilter = new ColumnFilter(GetSectionItems(), DescriptionColumn, StringTable.dDI());
        public static ColumnFilter ReferenceFilter = new ColumnFilter(GetSectionItems(), ReferenceColumn, StringTable.ddU());
        public static ColumnFilter StatusFilter = new ColumnFilter(GetSectionItems(), StatusColumn, StringTable.Cca());
        public static App.Builders.DateColumn CreatedRangeFilter = new App.Builders.DateColumn(GetSectionItems(), CreatedColumn, StringTable.dDi());
        public static App.Builders.DateColumn UpdatedRangeFilter = new App.Builders.DateColumn(GetSectionItems(), UpdatedColumn, StringTable.ddu());
        public static ColumnFilter NoteFilter = new ColumnFilter(GetSectionItems(), NoteColumn, StringTable.ddx());
        public static ColumnFilter CodeFilter = new ColumnFilter(GetSectionItems(), CodeColumn, StringTable.dDj());
        /// <summary>
        /// SummaryOrder is not bound to a column: it takes two string keys and adds its clause
        /// as-is in the constructor.
        /// </summary>
        public static ValueCriterion FlagFilter = new ValueCriterion(GetSectionItems(), FlagColumn, StringTable.ddY());
        public static NamedCriterion SummaryOrder = new NamedCriterion(GetSectionItems(), StringTable.ddy(), StringTable.ddZ());
        /// <summary>
        /// Values for this filter come from the given enum type; its default entry is created with
        /// value 0.
        /// </summary>
        public static EnumParameter StateFilter = new EnumParameter(GetSectionItems(), StateColumn, StringTable.BuR(), typeof(OBVEVO.Domain.Mails.MailOutResponseState));
        private static ClaimRecordModel _instance = null;
        public static SchemaTree GetSectionItems()
        {
            if ((_tmp == null))
            {
                _tmp = new SchemaTree(RecordTable);
            }
            return _tmp;
        }

        /// <summary>
        /// Lazy single instance; the first caller fixes both seven-day date windows for every later
        /// caller.
        /// </summary>
        public static ClaimRecordModel GetSummaryItems()
        {
            if ((_instance == null))
            {
                _instance = new ClaimRecordModel();
            }
            return _instance;
        }

        public ClaimRecordModel()
        {
            // TitleSection goes in first, so the title group precedes all filter groups in
            // SectionItems.
            TitleSection = new NamedGroup(GetSectionItems(), StringTable.ddz());
            SectionItems.Add(TitleSection);
            p_ItemListCreditorClaimByZoneByStatusAllowdUpdateForBackgroundTasks = new NamedGroup(GetSectionItems(), StringTable.dDI());
            p_ItemListCreditorClaimByZoneByStatusAllowdUpdateForBackgroundTasks.Items.Add(DescriptionFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
            SectionItems.Add(p_ItemListCreditorClaimByZoneByStatusAllowdUpdateForBackgroundTasks);
            p_ItemListCreditorClaimByZoneByLastChangeAllowdUpdateForBackgroundTasks = new NamedGroup(GetSectionItems(), StringTable.ddU());
            p_ItemListCreditorClaimByZoneByLastChangeAllowdUpdateForBackgroundTasks.Items.Add(ReferenceFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
            SectionItems.Add(p_ItemListCreditorClaimByZoneByLastChangeAllowdUpdateForBackgroundTasks);
            // Group name key dDk differs from StatusFilter's own label key Cca, unlike the other
            // groups, which reuse their filter's label.
            p_ItemListCreditorClaimByZoneByLRIAddedDateTimeAllowdUpdateForBackgroundTasks = new NamedGroup(GetSectionItems(), StringTable.dDk());
            p_ItemListCreditorClaimByZoneByLRIAddedDateTimeAllowdUpdateForBackgroundTasks.Items.Add(StatusFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
            SectionItems.Add(p_ItemListCreditorClaimByZoneByLRIAddedDateTimeAllowdUpdateForBackgroundTasks);
            p_ItemListCreditorClaimByZoneByAddedDateForBackgroundTasks = new NamedGroup(GetSectionItems(), StringTable.dDi());
            // Both date groups read DateTime.Now separately, so each window spans seven days but
            // the two may differ by the ticks between the calls.
            p_ItemListCreditorClaimByZoneByAddedDateForBackgroundTasks.Items.Add(CreatedRangeFilter.CreateFilter(DateMatchMode.Between, DateTime.Now.Subtract(new System.TimeSpan(7, 0, 0, 0)), DateTime.Now, false));
            SectionItems.Add(p_ItemListCreditorClaimByZoneByAddedDateForBackgroundTasks);
            p_ItemListCreditorClaimByZoneByRILastChangeByRIAddedDateTimeForBackgroundTasks = new NamedGroup(GetSectionItems(), StringTable.ddu());
            p_ItemListCreditorClaimByZoneByRILastChangeByRIAddedDateTimeForBackgroundTasks.Items.Add(UpdatedRangeFilter.CreateFilter(DateMatchMode.Between, DateTime.Now.Subtract(new System.TimeSpan(7, 0, 0, 0)), DateTime.Now, false));
            SectionItems.Add(p_ItemListCreditorClaimByZoneByRILastChangeByRIAddedDateTimeForBackgroundTasks);
            p_ItemListCreditorClaimByZoneByRIStatusAllowUpdatePacketsForBackgroundTasks = new NamedGroup(GetSectionItems(), StringTable.ddx());
            p_ItemListCreditorClaimByZoneByRIStatusAllowUpdatePacketsForBackgroundTasks.Items.Add(NoteFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
            SectionItems.Add(p_ItemListCreditorClaimByZoneByRIStatusAllowUpdatePacketsForBackgroundTasks);
            p_ItemListCreditorClaimByZoneByRIForBackgroundTasks = new NamedGroup(GetSectionItems(), StringTable.dDj());
            // Only the code filter uses Contains; the other text filters match from the start of
            // the value.
            p_ItemListCreditorClaimByZoneByRIForBackgroundTasks.Items.Add(CodeFilter.CreateNode(TextMatchMode.Contains, StringTable.ao(), false));
            SectionItems.Add(p_ItemListCreditorClaimByZoneByRIForBackgroundTasks);
            p_ItemListCreditorClaimByZoneNotDeletedForBackgroundTasks = new NamedGroup(GetSectionItems(), StringTable.ddY());
            // Added with both arguments true; unlike the text filters, no empty default value is
            // passed.
            p_ItemListCreditorClaimByZoneNotDeletedForBackgroundTasks.Items.Add(FlagFilter.CreatePredicate(true, true));
            SectionItems.Add(p_ItemListCreditorClaimByZoneNotDeletedForBackgroundTasks);
            p_ItemListCreditorClaimByZoneByChangedFieldBitAndIsDeletedForBackgroundTasks = new NamedGroup(GetSectionItems(), StringTable.ddy());
            // Clause comes from SummaryOrder's two string keys; no column or value is supplied.
            p_ItemListCreditorClaimByZoneByChangedFieldBitAndIsDeletedForBackgroundTasks.Items.Add(SummaryOrder.CreateClause());
            SectionItems.Add(p_ItemListCreditorClaimByZoneByChangedFieldBitAndIsDeletedForBackgroundTasks);
            p_ItemListCreditorClaimByZoneByChangedFieldBitForBackgroundTasks = new NamedGroup(GetSectionItems(), StringTable.BuR());
            // Default entry is value 0 of the enum type given to StateFilter.
            p_ItemListCreditorClaimByZoneByChangedFieldBitForBackgroundTasks.Items.Add(StateFilter.CreateEntry(0, false));
            SectionItems.Add(p_ItemListCreditorClaimByZoneByChangedFieldBitForBackgroundTasks);
        }
    }

}
