/*
 * Declares two simple text holders and a period report whose filter groups hang off one lazily
 * created schema tree rooted at a secondary table. NoteItem and DetailRecord hide the inherited
 * text properties with their own fields, so which value a caller sees depends on the reference
 * type used. PeriodReport's static fields set up two tables, their columns and filters, all tied
 * to that shared tree. Its constructor then fills the inherited SectionItems and SummaryItems
 * lists with named groups, and the date-based groups are computed from the clock when the report
 * is built.
 */
using System;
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
    public class NoteItem : TextSettingsBase
    {
        private string primaryText;

        public NoteItem()
        {
        }

        /// <summary>
        /// Hides TextSettingsBase.PrimaryText with a separate field: a value set through a
        /// TextSettingsBase reference lands in the base field and is not seen here, and the reverse
        /// also holds.
        /// </summary>
        public new string PrimaryText
        {
            get { return primaryText; }
            set { primaryText = value; }
        }
    }

    [ComVisible(true)]
    public class DetailRecord : TextSettingsBase
    {
        private string primaryText;

        private string secondaryText;

        private string reference;

        public DetailRecord()
        {
        }

        /// <summary>
        /// As in NoteItem, PrimaryText and SecondaryText here hide the base properties with their
        /// own fields, so base-typed and DetailRecord-typed access see different values.
        /// </summary>
        public new string PrimaryText
        {
            get { return primaryText; }
            set { primaryText = value; }
        }

        public new string SecondaryText
        {
            get { return secondaryText; }
            set { secondaryText = value; }
        }

        public string Reference
        {
            get { return reference; }
            set { reference = value; }
        }
    }

    [ComVisible(true)]
    public class PeriodReport : ReportBase
    {
        private NamedGroup TimeRange_Failure;
        private NamedGroup TimeRange_Yesterday;

        /// <summary>
        /// This field has no initializer. GetSectionItems fills it on first call, and that call
        /// already happens while the static filter fields below are initialized.
        /// </summary>
        private static SchemaTree schemaTree;
        private static TableDefinition primaryTable = new TableDefinition(DatabaseProvider.Connection, null, StringTable.aty(), StringTable.aty(), StringTable.dcR());
        private static TableDefinition secondaryTable = new TableDefinition(DatabaseProvider.Connection, null, StringTable.atY(), StringTable.atY(), StringTable.dcr());
        private static V primaryColumn = new V(primaryTable, StringTable.cYZ(), SqlDbType.Text, 0);
        private static V secondaryColumn = new V(secondaryTable, StringTable.vY(), SqlDbType.Text, 0);
        /// <summary>
        /// Static initializers run in textual order, so this is the first GetSectionItems call and
        /// it creates the tree from secondaryTable. secondaryTable must therefore stay declared
        /// above this line, or the tree would be built from null.
        /// </summary>
        private static ColumnFilter primaryFilter = new ColumnFilter(GetSectionItems(), primaryColumn, StringTable.dcS());
        private static ColumnFilter secondaryFilter = new ColumnFilter(GetSectionItems(), secondaryColumn, StringTable.Bwj());
        private static V dateField = new V(secondaryTable, StringTable.CVm(), SqlDbType.Date, 0);
        private static DateColumn dateColumn = new DateColumn(GetSectionItems(), dateField, StringTable.dcs());
        private static PeriodReport instance = null;

        #region Methods
        /// <summary>
        /// Static and marked new, so it hides ReportBase's instance GetSectionItems. Code in this
        /// class that calls GetSectionItems gets the SchemaTree, while a call through a ReportBase
        /// reference returns the SectionItems list.
        /// </summary>
        public static new SchemaTree GetSectionItems()
        {
            if (schemaTree == null)
            {
                schemaTree = new SchemaTree((u)secondaryTable);
            }
            return schemaTree;
        }

        /// <summary>
        /// Creates one PeriodReport on the first call and returns that same object afterwards; the
        /// public constructor can still create further instances.
        /// </summary>
        public static new PeriodReport GetSummaryItems()
        {
            if (instance == null)
            {
                instance = new PeriodReport();
            }
            return instance;
        }
        #endregion

        public PeriodReport()
        {
            TitleSection = new NamedGroup(GetSectionItems(), StringTable.dcT());
            SectionItems.Add(TitleSection);

            TotalsSection = new NamedGroup(GetSectionItems(), StringTable.dct());
            SummaryItems.Add(TotalsSection);

            TimeRange_Failure = new NamedGroup(GetSectionItems(), StringTable.dcU());
            TimeRange_Failure.Items.Add(secondaryFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
            SectionItems.Add(TimeRange_Failure);

            TimeRange_Yesterday = new NamedGroup(GetSectionItems(), StringTable.dcu());
            TimeRange_Yesterday.Items.Add(primaryFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
            SectionItems.Add(TimeRange_Yesterday);

            // DateNow drops the time of day, so the year, quarter and twelve-month limits below
            // all start at midnight.
            DateTime DateTimeNow = System.DateTime.Now;
            DateTime DateNow = DateTimeNow.Date;
            // CreateMonthSection keeps only the year and month, so passing the full current time
            // is enough; the group filters from day 1 of the current month.
            SummaryItems.Add(CreateMonthSection(System.DateTime.Now));


            NamedGroup TimeRange_ThisYear = new NamedGroup(GetSectionItems(), StringTable.dcV());
            TimeRange_ThisYear.Items.Add(dateColumn.CreateFilter(DateMatchMode.OnOrAfter, new System.DateTime(DateNow.Year, 1, 1), true));
            SummaryItems.Add(TimeRange_ThisYear);

            NamedGroup TimeRange_ThisQuarter = new NamedGroup(GetSectionItems(), StringTable.dcv());
            // AddMonths clamps the day to the length of the target month. On the 31st of month 5,
            // three months back gives the last day of month 2.
            TimeRange_ThisQuarter.Items.Add(dateColumn.CreateFilter(DateMatchMode.OnOrAfter, DateNow.AddMonths(-3), true));
            SummaryItems.Add(TimeRange_ThisQuarter);

            NamedGroup TimeRange_NearYear = new NamedGroup(GetSectionItems(), StringTable.dcW());
            // Twelve months back from today. For example, the 29th of month 2 in a leap year maps
            // to the 28th of month 2 a year earlier.
            TimeRange_NearYear.Items.Add(dateColumn.CreateFilter(DateMatchMode.OnOrAfter, DateNow.AddMonths(-12), true));
            SummaryItems.Add(TimeRange_NearYear);
        }

        /// <summary>
        /// Builds a new group on every call, holding one date filter that starts at the first day
        /// of d's month; the day and time of d are ignored.
        /// </summary>
        public NamedGroup CreateMonthSection(System.DateTime d)
        {
            return new NamedGroup(GetSectionItems(), StringTable.dcw())
            {
                Items =
                {
                    dateColumn.CreateFilter(DateMatchMode.OnOrAfter, new System.DateTime(d.Year, d.Month, 1), true)
                }
            };
        }
    }
}
