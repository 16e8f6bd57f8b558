/*
 * Describes a report filter model over a single claim table: static table and column definitions,
 * filter objects bound to one shared schema tree, and a constructor that adds a title group and
 * then four filter groups to SectionItems in display order. Static initializers run in textual
 * order, so ClaimTable exists before the first filter calls GetSectionItems to build the tree from
 * it. GetSummaryItems hands out one lazily built instance, and every filter default is fixed when
 * that instance is constructed.
 */
using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Data;
using Npgsql;
using Microsoft.VisualBasic;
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
    public class ClaimQueryModel : ReportBase
    {
        /// <summary>
        /// Shared schema tree, built on the first call to GetSectionItems; every filter and group
        /// in this class is attached to it.
        /// </summary>
        private static SchemaTree _tmp;
        private NamedGroup p_ItemListCreditorClaimByStatusAllowdUpdateForBackgroundTasks;
        private NamedGroup p_ItemListCreditorClaimByLastChangeAllowdUpdateForBackgroundTasks;
        private NamedGroup p_ItemListCreditorClaimByAddedDate;
        private NamedGroup p_ItemListCreditorClaimByRI;
        /// <summary>
        /// Must stay above the filter fields: they call GetSectionItems during static
        /// initialization, which builds the tree from this table.
        /// </summary>
        public static TableDefinition ClaimTable = new TableDefinition(DatabaseProvider.Connection(), null, StringTable.tK(), StringTable.tK(), StringTable.bLE());
        public static ColumnDefinition ComputedKeyColumn = new GuidField(ClaimTable, StringTable.alK());
        public static ColumnDefinition DescriptionColumn = new ColumnDefinition(ClaimTable, StringTable.abA(), System.Data.SqlDbType.Text, 0);
        public static ColumnDefinition ReferenceColumn = new ColumnDefinition(ClaimTable, StringTable.bLc(), System.Data.SqlDbType.Text, 0);
        public static ColumnDefinition DateColumn = new ColumnDefinition(ClaimTable, StringTable.abB(), System.Data.SqlDbType.DateTime, 0);
        public static ColumnDefinition NoteColumn = new ColumnDefinition(ClaimTable, StringTable.DdS(), System.Data.SqlDbType.Text, 0);
        public static ColumnDefinition CountColumn = new ColumnDefinition(ClaimTable, StringTable.ctH(), System.Data.SqlDbType.Int, 32);
        public static ColumnDefinition RateColumn = new ColumnDefinition(ClaimTable, StringTable.aJi(), System.Data.SqlDbType.Float, 64);
        public static ColumnDefinition CodeColumn = new ColumnDefinition(ClaimTable, StringTable.vY(), System.Data.SqlDbType.Text, 0);
        /// <summary>
        /// Bound to DescriptionColumn, not ReferenceColumn; its label key BiM is reused as the name
        /// of the group that holds it in the constructor.
        /// </summary>
        public static ColumnFilter ReferenceFilter = new ColumnFilter(GetSectionItems(), DescriptionColumn, StringTable.BiM());
        /// <summary>
        /// Filters ReferenceColumn despite its name.
        /// </summary>
        public static ColumnFilter NoteFilter = new ColumnFilter(GetSectionItems(), ReferenceColumn, StringTable.Bey());
        public static App.Builders.DateColumn DateRangeFilter = new App.Builders.DateColumn(GetSectionItems(), DateColumn, StringTable.BCS());
        public static ColumnFilter CodeFilter = new ColumnFilter(GetSectionItems(), CodeColumn, StringTable.dDj());
        private static ClaimQueryModel _instance = null;
        public static SchemaTree GetSectionItems()
        {
            if ((_tmp == null))
            {
                _tmp = new SchemaTree(ClaimTable);
            }
            return _tmp;
        }

        /// <summary>
        /// Returns one cached instance, created on first call, so later callers share its groups
        /// and its date window.
        /// </summary>
        public static ClaimQueryModel GetSummaryItems()
        {
            if ((_instance == null))
            {
                _instance = new ClaimQueryModel();
            }
            return _instance;
        }

        public ClaimQueryModel()
        {
            TitleSection = new NamedGroup(GetSectionItems(), StringTable.ddX());
            SectionItems.Add(TitleSection);
            p_ItemListCreditorClaimByStatusAllowdUpdateForBackgroundTasks = new NamedGroup(GetSectionItems(), StringTable.BiM());
            p_ItemListCreditorClaimByStatusAllowdUpdateForBackgroundTasks.Items.Add(ReferenceFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
            SectionItems.Add(p_ItemListCreditorClaimByStatusAllowdUpdateForBackgroundTasks);
            p_ItemListCreditorClaimByLastChangeAllowdUpdateForBackgroundTasks = new NamedGroup(GetSectionItems(), StringTable.Bey());
            p_ItemListCreditorClaimByLastChangeAllowdUpdateForBackgroundTasks.Items.Add(NoteFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
            SectionItems.Add(p_ItemListCreditorClaimByLastChangeAllowdUpdateForBackgroundTasks);
            p_ItemListCreditorClaimByAddedDate = new NamedGroup(GetSectionItems(), StringTable.BCS());
            // Default range is the seven days up to construction time, e.g. built at 09:00 on the
            // 15th it covers 09:00 on the 8th to 09:00 on the 15th; with the cached instance the
            // window does not move afterwards.
            p_ItemListCreditorClaimByAddedDate.Items.Add(DateRangeFilter.CreateFilter(DateMatchMode.Between, DateTime.Now.Subtract(new System.TimeSpan(7, 0, 0, 0)), DateTime.Now, false));
            SectionItems.Add(p_ItemListCreditorClaimByAddedDate);
            p_ItemListCreditorClaimByRI = new NamedGroup(GetSectionItems(), StringTable.dDj());
            // Unlike the two text filters above, the code filter matches anywhere in the value
            // rather than at the start.
            p_ItemListCreditorClaimByRI.Items.Add(CodeFilter.CreateNode(TextMatchMode.Contains, StringTable.ao(), false));
            SectionItems.Add(p_ItemListCreditorClaimByRI);
        }
    }

}
