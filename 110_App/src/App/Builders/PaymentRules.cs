/*
 * Defines two grid schemas, PaymentRules and ClientRules, that extend GridSchema with their own
 * tables, columns, filters and default filter groups, each exposed as a lazily created singleton.
 * Static field initializers describe the tables and columns and register every filter against the
 * SchemaTree that GridSchema shares. The constructor then adds summary groups, lets
 * GridSchema.BuildRows add the standard code and level rows, and appends one default group per
 * filter through the base AddItem. A static AddItem on each class inspects a group: on
 * PaymentRules it reports whether the group is the unlock group, and on ClientRules it picks an
 * export format.
 */
using System;
using System.Data;
using App.Adapters;
using App.Controls2;
using App.Core2;
using App.CreditorClaims;
using App.Criteria;
using App.Data4;
using App.Rendering;
using App.Resources;
using App.Schema;
using DataAccess;
using Microsoft.VisualBasic.CompilerServices;
using Reporting;

namespace App.Builders
{
	/// <summary>
	/// Singleton grid over rootGroup2 and secondaryGroup; the NamedGroup fields keep the default
	/// groups its constructor builds.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class PaymentRules : GridSchema
	{
		private NamedGroup amountGroup;
		private NamedGroup altAmountGroup;
		private NamedGroup userIdGroup;
		private NamedGroup openDateGroup;
		private NamedGroup closeDateGroup;
		private NamedGroup feeGroup;
		private NamedGroup commentGroup;
		private NamedGroup refGroup;
		private NamedGroup ruleGroup;

		/// <summary>
		/// Every column below belongs to rootGroup2 except altAmountBinding, which belongs to
		/// secondaryGroup.
		/// </summary>
		public static TableDefinition rootGroup2 = new TableDefinition(DatabaseProvider.Connection(), (TableDefinition)null, StringTable.tL(), StringTable.tL(), StringTable.Eop());
		public static TableDefinition secondaryGroup = new TableDefinition(DatabaseProvider.Connection(), (TableDefinition)null, StringTable.aFB(), StringTable.aFB(), StringTable.dDb());
		public static ColumnDefinition lookupBinding2 = new GuidField(rootGroup2, StringTable.LocalText696());
		public static ColumnDefinition amountBinding = new ColumnDefinition(rootGroup2, StringTable.azO(), SqlDbType.Int, 32);
		public static ColumnDefinition altAmountBinding = new ColumnDefinition(secondaryGroup, StringTable.azm(), SqlDbType.Int, 32);
		public static ColumnDefinition userIdBinding = new ColumnDefinition(rootGroup2, StringTable.azP(), SqlDbType.Int, 32);
		public static ColumnDefinition openDateBinding = new ColumnDefinition(rootGroup2, StringTable.LocalText700(), SqlDbType.DateTime, 0);
		public static ColumnDefinition closeDateBinding = new ColumnDefinition(rootGroup2, StringTable.Dhq(), SqlDbType.DateTime, 0);
		public static ColumnDefinition feeBinding = new ColumnDefinition(rootGroup2, StringTable.LocalText699(), SqlDbType.Money, 64);
		public static ColumnDefinition commentBinding = new ColumnDefinition(rootGroup2, StringTable.Byv(), SqlDbType.Text, 0);
		public static ColumnDefinition refBinding = new ColumnDefinition(rootGroup2, StringTable.azq(), SqlDbType.Text, 0);
		public static ColumnDefinition flagBinding = new ColumnDefinition(rootGroup2, StringTable.ByU(), SqlDbType.Bit, 1);
		/// <summary>
		/// Backing field for this class's GetSectionItems singleton; ClientRules has its own
		/// instance field, so each class keeps a separate object.
		/// </summary>
		private static GridSchema instance = null;
		/// <summary>
		/// Filters register with GridSchema.GetSectionItems(), the shared SchemaTree, not with this
		/// class's hiding accessor; amount, alt amount and user id take lower bounds only, while
		/// the fee filter takes both bounds.
		/// </summary>
		public static NumericColumn amountFilter = new NumericColumn(GridSchema.GetSectionItems(), amountBinding, StringTable.EoQ(), NumericColumn.RangeKind.Lower);
		public static NumericColumn altAmountFilter = new NumericColumn(GridSchema.GetSectionItems(), altAmountBinding, StringTable.Eoq(), NumericColumn.RangeKind.Lower);
		public static NumericColumn userIdFilter = new NumericColumn(GridSchema.GetSectionItems(), userIdBinding, StringTable.EoR(), NumericColumn.RangeKind.Lower);
		public static DateColumn openDateFilter = new DateColumn(GridSchema.GetSectionItems(), openDateBinding, StringTable.Eor());
		public static DateColumn closeDateFilter = new DateColumn(GridSchema.GetSectionItems(), closeDateBinding, StringTable.EoS());
		public static NumericColumn feeFilter = new NumericColumn(GridSchema.GetSectionItems(), feeBinding, StringTable.Eos(), NumericColumn.RangeKind.Both);
		public static ColumnFilter commentFilter = new ColumnFilter(GridSchema.GetSectionItems(), commentBinding, StringTable.EoT());
		public static ColumnFilter refFilter = new ColumnFilter(GridSchema.GetSectionItems(), refBinding, StringTable.dKs());
		/// <summary>
		/// lockRule and unlockRule share their first string-table argument and differ only in the
		/// second.
		/// </summary>
		public static NamedCriterion commentRule = new NamedCriterion(GridSchema.GetSectionItems(), StringTable.Eot(), StringTable.EoU());
		public static DateCriterion closeRule = new DateCriterion(GridSchema.GetSectionItems(), closeDateBinding, StringTable.Eou());
		public static NamedCriterion lockRule = new NamedCriterion(GridSchema.GetSectionItems(), StringTable.EoV(), StringTable.Eov());
		public static NamedCriterion unlockRule = new NamedCriterion(GridSchema.GetSectionItems(), StringTable.EoV(), StringTable.EoW());
		/// <summary>
		/// Static and filled by the constructor; the static AddItem compares groups against its
		/// label and item count, which is two after one constructor run (unlockRule, then
		/// lockRule).
		/// </summary>
		private static NamedGroup unlockGroup = new NamedGroup(GridSchema.GetSectionItems(), StringTable.Eow());

		/// <summary>
		/// Lazily creates the single PaymentRules and returns it typed as GridSchema. Declared new,
		/// it hides GridSchema.GetSectionItems, which returns the SchemaTree, so code in this class
		/// must qualify the name to reach the tree.
		/// </summary>
		public static new GridSchema GetSectionItems()
		{
			if (instance == null)
			{
				instance = new PaymentRules();
			}
			return instance;
		}

		/// <summary>
		/// Runs after the GridSchema constructor has created entries. Summary groups go to
		/// SummaryItems first, BuildRows then adds the title and the code and level rows, and only
		/// after that are the filter groups appended, so they follow those rows in SectionItems and
		/// entries.
		/// </summary>
		protected PaymentRules()
		{
			// Each GetSectionItems call here is qualified with GridSchema: unqualified it would
			// mean this class's singleton accessor, which during construction still sees instance
			// as null and would start another PaymentRules.
			TotalsSection = new NamedGroup(GridSchema.GetSectionItems(), StringTable.EoX());
			SummaryItems.Add(TotalsSection);
			ruleGroup = new NamedGroup(GridSchema.GetSectionItems(), StringTable.Eox());
			ruleGroup.Items.Add(commentRule.CreateClause());
			// closeRule contributes a predicate (CreatePredicate with false) where the other two
			// criteria contribute clauses.
			ruleGroup.Items.Add(closeRule.CreatePredicate(false));
			ruleGroup.Items.Add(lockRule.CreateClause());
			SummaryItems.Add(ruleGroup);
			unlockGroup.Items.Add(unlockRule.CreateClause());
			unlockGroup.Items.Add(lockRule.CreateClause());
			SummaryItems.Add(unlockGroup);
			this.BuildRows();
			userIdGroup = new NamedGroup(GridSchema.GetSectionItems(), StringTable.EoR());
			// Default is Equal to 1. base.AddItem is required because the static AddItem below
			// hides the inherited instance method, and only the base method adds the group to both
			// SectionItems and entries.
			userIdGroup.Items.Add(userIdFilter.CreateRange(CompareOperator.Equal, decimal.One, false));
			base.AddItem(userIdGroup);
			amountGroup = new NamedGroup(GridSchema.GetSectionItems(), StringTable.EoQ());
			amountGroup.Items.Add(amountFilter.CreateRange(CompareOperator.Equal, decimal.One, false));
			base.AddItem(amountGroup);
			altAmountGroup = new NamedGroup(GridSchema.GetSectionItems(), StringTable.Eoq());
			altAmountGroup.Items.Add(altAmountFilter.CreateRange(CompareOperator.Equal, decimal.One, false));
			base.AddItem(altAmountGroup);
			openDateGroup = new NamedGroup(GridSchema.GetSectionItems(), StringTable.Ceb());
			// The window is the 30 days up to construction: built at noon on some day, it runs
			// from noon thirty days earlier to that moment. The bounds are computed once, when the
			// constructor runs.
			openDateGroup.Items.Add(openDateFilter.CreateFilter(DateMatchMode.Between, DateTime.Now.Subtract(new TimeSpan(30, 0, 0, 0)), DateTime.Now, false));
			base.AddItem(openDateGroup);
			closeDateGroup = new NamedGroup(GridSchema.GetSectionItems(), StringTable.EoY());
			closeDateGroup.Items.Add(closeDateFilter.CreateFilter(DateMatchMode.Between, DateTime.Now.Subtract(new TimeSpan(30, 0, 0, 0)), DateTime.Now, false));
			base.AddItem(closeDateGroup);
			feeGroup = new NamedGroup(GridSchema.GetSectionItems(), StringTable.Eos());
			// Fee defaults to strictly greater than zero, unlike the Equal 1 defaults above.
			feeGroup.Items.Add(feeFilter.CreateRange(CompareOperator.Greater, decimal.Zero, false));
			base.AddItem(feeGroup);
			commentGroup = new NamedGroup(GridSchema.GetSectionItems(), StringTable.EoT());
			// Text groups default to a StartsWith match against StringTable.ao().
			commentGroup.Items.Add(commentFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
			base.AddItem(commentGroup);
			refGroup = new NamedGroup(GridSchema.GetSectionItems(), StringTable.dKs());
			refGroup.Items.Add(refFilter.CreateNode(TextMatchMode.StartsWith, StringTable.ao(), false));
			base.AddItem(refGroup);
		}

		/// <summary>
		/// Reports whether group is the unlock group in an enabled, flagged state. Being static and
		/// new, it hides GridSchema's instance AddItem and adds nothing to any list.
		/// </summary>
		public static new bool AddItem(NamedGroup group)
		{
			ValueCell cell;
			bool result;
			// The conditions short-circuit in order, so group.Items[0] is read only after the
			// label and item count match. The type test is exact, so a ValueCell subclass fails.
			// CompareString with false compares binary, so case must match, and a null string
			// equals an empty one.
			if (group != null && Operators.CompareString(group.Label, unlockGroup.Label, false) == 0 && group.Items.Count == unlockGroup.Items.Count && group.Items[0].GetType() == typeof(ValueCell))
			{
				cell = (ValueCell)group.Items[0];
				// True only when the first cell is owned by unlockRule, is enabled and has Flag
				// set; every other input returns false.
				result = Operators.CompareString(cell.Owner(), unlockRule.GetName(), false) == 0 && cell.IsEnabled() && cell.Flag;
			}
			else
			{
				result = false;
			}
			return result;
		}
	}

	/// <summary>
	/// Singleton grid over rootGroup3 with id, code and date default groups and two single-item
	/// summary groups that AddItem uses to pick an export format.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class ClientRules : GridSchema
	{
		private NamedGroup idGroup;
		private NamedGroup codeGroup;
		private NamedGroup dateGroup;

		/// <summary>
		/// Built from the same string-table arguments as PaymentRules.secondaryGroup but a separate
		/// definition object; idBinding and codeBinding2 likewise reuse the column names of
		/// userIdBinding and altAmountBinding.
		/// </summary>
		public static TableDefinition rootGroup3 = new TableDefinition(DatabaseProvider.Connection(), (TableDefinition)null, StringTable.aFB(), StringTable.aFB(), StringTable.dDb());
		public static ColumnDefinition lookupBinding3 = new GuidField(rootGroup3, StringTable.LocalText697());
		public static ColumnDefinition idBinding = new ColumnDefinition(rootGroup3, StringTable.azP(), SqlDbType.Int, 32);
		public static ColumnDefinition codeBinding2 = new ColumnDefinition(rootGroup3, StringTable.azm(), SqlDbType.Int, 32);
		public static ColumnDefinition nameBinding = new ColumnDefinition(rootGroup3, StringTable.azM(), SqlDbType.Text, 0);
		public static ColumnDefinition dateBinding = new ColumnDefinition(rootGroup3, StringTable.LocalText700(), SqlDbType.DateTime, 0);
		public static ColumnDefinition amountBinding = new ColumnDefinition(rootGroup3, StringTable.DYZ(), SqlDbType.Money, 64);
		private static GridSchema instance = null;
		public static NumericColumn idFilter = new NumericColumn(GridSchema.GetSectionItems(), idBinding, StringTable.EoR(), NumericColumn.RangeKind.Lower);
		public static NumericColumn codeFilter = new NumericColumn(GridSchema.GetSectionItems(), codeBinding2, StringTable.Eoq(), NumericColumn.RangeKind.Lower);
		public static ColumnFilter nameFilter = new ColumnFilter(GridSchema.GetSectionItems(), nameBinding, StringTable.lI());
		public static DateColumn dateFilter = new DateColumn(GridSchema.GetSectionItems(), dateBinding, StringTable.Eor());
		public static NumericColumn amountFilter = new NumericColumn(GridSchema.GetSectionItems(), amountBinding, StringTable.Eos(), NumericColumn.RangeKind.Both);
		public static NamedCriterion lockRule = new NamedCriterion(GridSchema.GetSectionItems(), StringTable.Eoy(), StringTable.EoZ());
		public static NamedCriterion unlockRule = new NamedCriterion(GridSchema.GetSectionItems(), StringTable.Eoz(), StringTable.EPA());
		/// <summary>
		/// Each static group receives one clause in the constructor, so AddItem accepts only
		/// incoming groups with exactly one item.
		/// </summary>
		private static NamedGroup lockGroup = new NamedGroup(GridSchema.GetSectionItems(), StringTable.Eox());
		private static NamedGroup unlockGroup = new NamedGroup(GridSchema.GetSectionItems(), StringTable.Eow());

		public static new GridSchema GetSectionItems()
		{
			if (instance == null)
			{
				instance = new ClientRules();
			}
			return instance;
		}

		/// <summary>
		/// Same order as PaymentRules: summary groups, then BuildRows, then the default groups
		/// through base.AddItem, which the static AddItem below hides.
		/// </summary>
		protected ClientRules()
		{
			TotalsSection = new NamedGroup(GridSchema.GetSectionItems(), StringTable.EoX());
			SummaryItems.Add(TotalsSection);
			lockGroup.Items.Add(lockRule.CreateClause());
			SummaryItems.Add(lockGroup);
			unlockGroup.Items.Add(unlockRule.CreateClause());
			SummaryItems.Add(unlockGroup);
			this.BuildRows();
			idGroup = new NamedGroup(GridSchema.GetSectionItems(), StringTable.EoR());
			idGroup.Items.Add(idFilter.CreateRange(CompareOperator.Equal, decimal.One, false));
			base.AddItem(idGroup);
			codeGroup = new NamedGroup(GridSchema.GetSectionItems(), StringTable.Eoq());
			codeGroup.Items.Add(codeFilter.CreateRange(CompareOperator.Equal, decimal.One, false));
			base.AddItem(codeGroup);
			dateGroup = new NamedGroup(GridSchema.GetSectionItems(), StringTable.Ceb());
			dateGroup.Items.Add(dateFilter.CreateFilter(DateMatchMode.Between, DateTime.Now.Subtract(new TimeSpan(30, 0, 0, 0)), DateTime.Now, false));
			base.AddItem(dateGroup);
		}

		/// <summary>
		/// Maps a group to an export format: null or anything unrecognised gives Csv, an enabled
		/// flagged unlock group gives Pdf, and an enabled flagged lock group gives Excel.
		/// </summary>
		public static new ExportFormat AddItem(NamedGroup group)
		{
			if (group == null)
			{
				return ExportFormat.Csv;
			}
			// The unlock test runs first; if its label matches but the cell is disabled, unflagged
			// or owned by another rule, control falls through to the lock test and then to Csv.
			if (Operators.CompareString(group.Label, unlockGroup.Label, false) == 0 && group.Items.Count == unlockGroup.Items.Count && group.Items[0].GetType() == typeof(ValueCell))
			{
				ValueCell cell = (ValueCell)group.Items[0];
				if (Operators.CompareString(cell.Owner(), unlockRule.GetName(), false) == 0 && cell.IsEnabled() && cell.Flag)
				{
					return ExportFormat.Pdf;
				}
			}
			if (Operators.CompareString(group.Label, lockGroup.Label, false) == 0 && group.Items.Count == lockGroup.Items.Count && group.Items[0].GetType() == typeof(ValueCell))
			{
				ValueCell cell = (ValueCell)group.Items[0];
				if (Operators.CompareString(cell.Owner(), lockRule.GetName(), false) == 0 && cell.IsEnabled() && cell.Flag)
				{
					return ExportFormat.Excel;
				}
			}
			return ExportFormat.Csv;
		}
	}
}
