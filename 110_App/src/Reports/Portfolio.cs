/*
 * Builds numeric summaries and a text report for one holdings set. Portfolio wraps each HoldingSet
 * record in a PeriodSnapshot and keeps them in enumeration order; its first, last, sum, peak,
 * growth and change figures all resolve a key through PeriodSnapshot.ComputeMetric. BuildReport
 * works separately from the snapshots: it loads creditor entries for a procedure, totals net
 * amounts by kind and status at reportDate, and appends one section per creditor group plus a
 * closing totals block. Every amount query in BuildReport and AppendCreditorSection shares
 * reportDate as its cutoff.
 */
using AmaCore;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using DataSync;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Reporting;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;
using CreditorRow = CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow;

namespace Reports
{
	/// <summary>
	/// Holds the snapshots in the order HoldingSet.A enumerates them, so "first" and "last" below
	/// mean first and last in that order, not earliest and latest by date.
	/// </summary>
	[ComVisible(true)]
	public class Portfolio
	{
		private ArrayList snapshots;

		/// <summary>
		/// Set once in the constructor to one day before DateTime.MaxValue and passed as the cutoff
		/// date to every balance and entry query in the report methods.
		/// </summary>
		private DateTime reportDate;

		public Portfolio(HoldingSet holdings)
		{
			reportDate = DateTime.MaxValue.AddDays(-1.0);
			// The ArrayList is presized from holdings.A.ag; the count still comes only from the
			// records actually enumerated.
			snapshots = new ArrayList(holdings.A.ag);
			foreach (HoldingSet.HoldingRecord record in holdings.A)
			{
				PeriodSnapshot snapshot = new PeriodSnapshot(record);
				snapshots.Add(snapshot);
			}
		}

		internal int SnapshotCount() => snapshots.Count;

		/// <summary>
		/// Returns the first snapshot's metric rounded to 2 places, or 0 when there are no
		/// snapshots.
		/// </summary>
		internal double FirstValue(string key)
		{
			double result;
			if (snapshots.Count > 0)
			{
				double value = ((PeriodSnapshot)snapshots[0]).ComputeMetric(key);
				result = Math.Round(value, 2);
			}
			else
			{
				result = 0.0;
			}
			return result;
		}

		/// <summary>
		/// Same as FirstValue but for the last snapshot; with one snapshot both return the same
		/// value.
		/// </summary>
		internal double LastValue(string key)
		{
			int count = snapshots.Count;
			double result;
			if (count > 0)
			{
				int index = checked(count - 1);
				double value = ((PeriodSnapshot)snapshots[index]).ComputeMetric(key);
				result = Math.Round(value, 2);
			}
			else
			{
				result = 0.0;
			}
			return result;
		}

		/// <summary>
		/// Adds the unrounded metric of every snapshot and rounds only the total, so the result can
		/// differ from summing the rounded per-snapshot values.
		/// </summary>
		internal double SumValue(string key)
		{
			double num = 0.0;
			IEnumerator enumerator = default(IEnumerator);
			try
			{
				enumerator = snapshots.GetEnumerator();
				while (enumerator.MoveNext())
				{
					PeriodSnapshot snapshot = (PeriodSnapshot)enumerator.Current;
					num += snapshot.ComputeMetric(key);
				}
			}
			finally
			{
				if (enumerator is IDisposable)
				{
					(enumerator as IDisposable).Dispose();
				}
			}
			return Math.Round(num, 2);
		}

		/// <summary>
		/// Starts from 0, so an empty list or a list of only negative metrics yields 0.
		/// </summary>
		internal double PeakValue(string key)
		{
			double num = 0.0;
			IEnumerator enumerator = default(IEnumerator);
			try
			{
				enumerator = snapshots.GetEnumerator();
				while (enumerator.MoveNext())
				{
					PeriodSnapshot snapshot = (PeriodSnapshot)enumerator.Current;
					num = Math.Max(snapshot.ComputeMetric(key), num);
				}
			}
			finally
			{
				if (enumerator is IDisposable)
				{
					(enumerator as IDisposable).Dispose();
				}
			}
			return Math.Round(num, 2);
		}

		/// <summary>
		/// Uses the rounded first and last values and returns 100 × (last / first)^(1 / (n − 1)).
		/// Example: first 100, last 121, three snapshots gives 1.21^0.5 = 1.1, returned as 110.
		/// Returns 0 when there are no snapshots or the first value is 0.
		/// </summary>
		internal double CompoundGrowthRate(string key)
		{
			int count = snapshots.Count;
			double num = this.FirstValue(key);
			double num2 = this.LastValue(key);
			double num3 = 0.0;
			if (count > 0 && num != 0.0)
			{
				num3 = Math.Pow(num2 / num, 1.0 / ((double)count - 1.0));
			}
			return Math.Round(100.0 * num3, 2);
		}

		internal double ChangeValue(string key)
		{
			double num = this.FirstValue(key);
			double num2 = this.LastValue(key);
			return Math.Round(num2 - num, 2);
		}

		/// <summary>
		/// Example: first 200, last 250 gives 100 × 50 / 200 = 25. A first value of 0 yields 0
		/// instead of dividing.
		/// </summary>
		internal double PercentChange(string key)
		{
			double num = this.FirstValue(key);
			double num2 = this.LastValue(key);
			double result;
			if (num != 0.0)
			{
				double num3 = 100.0 * (num2 - num);
				result = Math.Round(num3 / num, 2);
			}
			else
			{
				result = 0.0;
			}
			return result;
		}

		/// <summary>
		/// One entry per snapshot, keyed by the snapshot's date, with the unrounded metric.
		/// </summary>
		internal DatedValueCollection ValueTable(string key)
		{
			DatedValueCollection values = new DatedValueCollection();
			IEnumerator enumerator = default(IEnumerator);
			try
			{
				enumerator = snapshots.GetEnumerator();
				while (enumerator.MoveNext())
				{
					PeriodSnapshot snapshot = (PeriodSnapshot)enumerator.Current;
					values.AddValue(snapshot.Date(), snapshot.ComputeMetric(key));
				}
			}
			finally
			{
				if (enumerator is IDisposable)
				{
					(enumerator as IDisposable).Dispose();
				}
			}
			return values;
		}

		/// <summary>
		/// Needs at least one snapshot; on an empty list ArrayList throws
		/// ArgumentOutOfRangeException.
		/// </summary>
		[SpecialName]
		internal DateTime FirstDate()
		{
			return ((PeriodSnapshot)snapshots[0]).Date();
		}

		/// <summary>
		/// Needs at least one snapshot; with none the index is −1 and ArrayList throws.
		/// </summary>
		[SpecialName]
		internal DateTime LastDate()
		{
			int index = checked(snapshots.Count - 1);
			return ((PeriodSnapshot)snapshots[index]).Date();
		}

		public StringBuilder BuildReport(Guid procedureId)
		{
			// Decides whether kind 10 amounts and sections are included; the check uses the first
			// row of the loaded procedure.
			bool hasDefaultDebtor = DebtorRepository.HasDefaultDebtor(ProcedureService.LoadByIdentifier(procedureId).A[0].B, null);
			StringBuilder stringBuilder = new StringBuilder();
			stringBuilder.Append(StringTable.bnt());
			stringBuilder.Append(StringTable.bnU());
			double num2 = 0.0;
			double num3 = 0.0;
			Assignment assignment = new Assignment(procedureId, null);
			new global::App.Reporting.SalesReport(assignment);
			// Loaded once and shared by every net amount and section below so all figures use the
			// same cash flows.
			List<CashFlow> accountListRefunds = CashFlow.A(global::App.Data4.DbConnectionManager.Connection, procedureId);
			// num2 first collects status 0 net amounts for kinds 1, 2 and 3, and 10 when the
			// default debtor applies.
			num2 += Convert.ToDouble(ComputeNetAmount(assignment, 1, 0, reportDate, accountListRefunds));
			num2 += Convert.ToDouble(ComputeNetAmount(assignment, 2, 0, reportDate, accountListRefunds));
			num2 += Convert.ToDouble(ComputeNetAmount(assignment, 3, 0, reportDate, accountListRefunds));
			if (hasDefaultDebtor)
			{
				num2 += Convert.ToDouble(ComputeNetAmount(assignment, 10, 0, reportDate, accountListRefunds));
			}
			// num3 collects status 4 net amounts for kind 3, and 10 when applicable.
			num3 += Convert.ToDouble(ComputeNetAmount(assignment, 3, 4, reportDate, accountListRefunds));
			if (hasDefaultDebtor)
			{
				num3 += Convert.ToDouble(ComputeNetAmount(assignment, 10, 4, reportDate, accountListRefunds));
			}
			// After these two steps num3 holds the original status 0 total and num2 that total
			// minus the status 4 total. Example: status 0 sum 1000, status 4 sum 300 gives num2 =
			// 700 and num3 = 1000.
			num2 -= num3;
			num3 += num2;
			AppendCreditorSection(stringBuilder, procedureId, 1, 0, 0, num2, num3, StringTable.bnu(), accountListRefunds);
			AppendCreditorSection(stringBuilder, procedureId, 2, 0, 0, num2, num3, StringTable.bnV(), accountListRefunds);
			if (hasDefaultDebtor)
			{
				AppendCreditorSection(stringBuilder, procedureId, 10, 4, 0, num2, num3, StringTable.bnv(), accountListRefunds);
				// Sections with percentOnly pass 0 as the net total, so their rows are set against
				// num3 only.
				AppendCreditorSection(stringBuilder, procedureId, 10, 0, 4, 0.0, num3, StringTable.bnW(), accountListRefunds, true);
			}
			// The kind 3 section header depends on hasDefaultDebtor, and the following section
			// embeds that same header in its own format string.
			string header = Conversions.ToString(Interaction.IIf(hasDefaultDebtor, StringTable.bnw(), StringTable.bnv()));
			AppendCreditorSection(stringBuilder, procedureId, 3, 4, 0, num2, num3, header, accountListRefunds);
			AppendCreditorSection(stringBuilder, procedureId, 3, 0, 4, 0.0, num3, string.Format(StringTable.bnX(), header), accountListRefunds, true);
			// With the example above, 700 + 1000 > 0, so the block prints 1000 and then 1000 − 700
			// = 300, the status 4 total.
			if (num2 + num3 > 0.0)
			{
				stringBuilder.Append(StringTable.bnx());
				stringBuilder.Append(StringTable.bnY());
				stringBuilder.Append(CommonHelpers.DoubleToText(num3));
				stringBuilder.Append(StringTable.bny());
				stringBuilder.Append(CommonHelpers.DoubleToText(num3 - num2));
				stringBuilder.Append(StringTable.bnZ());
				stringBuilder.Append(StringTable.bnz());
			}
			stringBuilder.Append(StringTable.BoZ());
			return stringBuilder;
		}

		/// <summary>
		/// Filters the assignment's items by kind, mapped status code and date, drops linked items,
		/// then subtracts BalanceCalculator's total for the same items from their summed amounts.
		/// The subtraction runs in double and is converted back to decimal.
		/// </summary>
		private static decimal ComputeNetAmount(Assignment assignment, byte kind, byte status, DateTime date, IEnumerable<CashFlow> refunds)
		{
			IEnumerable<CreditorRow> inputOplist = BalanceCalculator.FilterItemsByDate(assignment, kind, AmountQueries.MapStatusToCode(kind, status), date, false);
			inputOplist = ReportBuilder.ExcludeLinks(inputOplist);
			decimal num = BalanceCalculator.SumItemAmounts(inputOplist);
			double num2 = BalanceCalculator.CalculateTotalAmount(assignment, kind, status, date, inputOplist, refunds);
			return new decimal(Convert.ToDouble(num) - num2);
		}

		/// <summary>
		/// Writes nothing, not even the header, when no loaded row passes the filter. Rows are kept
		/// when Column41 is null or Rank is not 1.
		/// </summary>
		private void AppendCreditorSection(StringBuilder builder, Guid procedureId, byte kind, byte statusFrom, byte statusTo, double netTotal, double total, string header, IEnumerable<CashFlow> refunds, bool percentOnly = false)
		{
			CreditorRegistryDataSet dataSet = new CreditorRegistryDataSet();
			AmountQueries.LoadDailyEntries(procedureId, kind, reportDate, statusFrom, statusTo, dataSet);
			CreditorRegistryDataSet.CreditorTable table = dataSet.a;
			List<CreditorRow> list = table.Where(row => row.IsColumn41Null() || row.Rank != 1).ToList();
			if (list.Count > 0)
			{
				// SupplierIds already written; a later row with one of these is skipped so each
				// supplier appears once.
				List<Guid> list2 = new List<Guid>();
				builder.AppendFormat(StringTable.bOA(), header);
				foreach (CreditorRow current in list)
				{
					string text = string.Empty;
					if (!current.IsColumn45Null())
					{
						Guid supplierId = current.SupplierId;
						if (list2.FindIndex(id => id == supplierId) != -1)
						{
							continue;
						}
						list2.Add(supplierId);
						// The first row of a supplier collects the formatted addresses of every
						// filtered row with that SupplierId, joined pairwise with the bOa format.
						// The printed value still comes only from this first row.
						foreach (CreditorRow related in list.FindAll(other => !other.IsColumn45Null() && other.SupplierId.Equals(current.SupplierId)))
						{
							string text2 = ReportBase.FormatAddress(related.ContactId, true, false);
							if (string.IsNullOrEmpty(text))
							{
								text = text2;
							}
							else
							{
								text = string.Format(StringTable.bOa(), text, text2);
							}
						}
					}
					// Rows whose Column45 is null skip grouping and show only their own address.
					if (string.IsNullOrEmpty(text))
					{
						text = ReportBase.FormatAddress(current.ContactId, true, false);
					}
					// Row value is Fee2 minus the entry's balance at reportDate, given the shared
					// refunds.
					double value = Convert.ToDouble(decimal.Subtract(current.Fee2, BalanceCalculator.GetBalanceAt(current.Identifier, reportDate, refunds)));
					if (percentOnly)
					{
						ReportWriter.AppendPercentRow(builder, text, value, 0.0, total, true);
					}
					else
					{
						ReportWriter.AppendPercentRow(builder, text, value, netTotal, total, false);
					}
				}
			}
		}

		/// <summary>
		/// Adds the rounded metric of each snapshot except the last whose date falls on day 1 of
		/// its year, then the last snapshot's rounded metric. Example: three snapshots, only the
		/// middle one on day 1 with 50, last with 20 gives 70.
		/// </summary>
		internal double YearToDateValue(string key)
		{
			double num = 0.0;
			if (snapshots.Count > 1)
			{
				int last = checked(snapshots.Count - 2);
				for (int i = 0; i <= last; i = checked(i + 1))
				{
					PeriodSnapshot snapshot = (PeriodSnapshot)snapshots[i];
					if (snapshot.Date().DayOfYear == 1)
					{
						double value = snapshot.ComputeMetric(key);
						num += Math.Round(value, 2);
					}
				}
			}
			return snapshots.Count > 0 ? num + Math.Round(((PeriodSnapshot)snapshots[checked(snapshots.Count - 1)]).ComputeMetric(key), 2) : num;
		}
	}

	/// <summary>
	/// Wraps a single HoldingSet record and derives named metrics from its fields; it keeps a
	/// reference to the record passed in.
	/// </summary>
	[ComVisible(true)]
	public class PeriodSnapshot
	{
		private HoldingSet.HoldingRecord record;

		public PeriodSnapshot(HoldingSet.HoldingRecord holdingRecord)
		{
			record = holdingRecord;
		}

		/// <summary>
		/// The snapshot's date is the record's B field, used for ValueTable entries and the
		/// day-of-year check in YearToDateValue.
		/// </summary>
		[SpecialName]
		internal DateTime Date()
		{
			return record.B;
		}

		/// <summary>
		/// Reads the record column by name and converts it with Visual Basic conversion rules, so
		/// unconvertible values throw.
		/// </summary>
		internal double GetRawValue(string key)
		{
			return Conversions.ToDouble(record[key]);
		}

		/// <summary>
		/// Picks the branch whose StringTable key equals key under binary, case-sensitive
		/// comparison; the first match wins. Several branches call ComputeMetric again for other
		/// keys, so those keys must stay defined. Ratio branches return 0 when the denominator is
		/// 0. An unmatched key shows an error message and returns 0.
		/// </summary>
		internal double ComputeMetric(string key)
		{
			double num = 0.0;
			HoldingSet.HoldingRecord row = record;
			if (Operators.CompareString(key, StringTable.bOB(), false) == 0)
			{
				num = row.K;
			}
			else if (Operators.CompareString(key, StringTable.bOb(), false) == 0)
			{
				num = row.G;
			}
			else if (Operators.CompareString(key, StringTable.bOC(), false) == 0)
			{
				num = row.b + row.d + row.E + row.e + row.f;
			}
			else if (Operators.CompareString(key, StringTable.bOc(), false) == 0)
			{
				num = row.j;
			}
			else if (Operators.CompareString(key, StringTable.bOD(), false) == 0)
			{
				num = row.j;
			}
			else if (Operators.CompareString(key, StringTable.bOd(), false) == 0)
			{
				num = row.n;
			}
			else if (Operators.CompareString(key, StringTable.bOE(), false) == 0)
			{
				num = row.g;
			}
			else if (Operators.CompareString(key, StringTable.bOe(), false) == 0)
			{
				num = row.H;
			}
			else if (Operators.CompareString(key, StringTable.bOF(), false) == 0)
			{
				num = row.h;
			}
			else if (Operators.CompareString(key, StringTable.bOf(), false) == 0)
			{
				num = row.I;
			}
			else if (Operators.CompareString(key, StringTable.bOG(), false) == 0)
			{
				num = row.i;
			}
			else if (Operators.CompareString(key, StringTable.bOg(), false) == 0)
			{
				num = row.h + row.I + row.i + row.J;
			}
			else if (Operators.CompareString(key, StringTable.bOH(), false) == 0)
			{
				num = row.I + row.i - row.L;
			}
			else if (Operators.CompareString(key, StringTable.bOh(), false) == 0)
			{
				num = row.h;
			}
			else if (Operators.CompareString(key, StringTable.bOI(), false) == 0)
			{
				num = row.h;
			}
			else if (Operators.CompareString(key, StringTable.bOi(), false) == 0)
			{
				num = 0.0;
			}
			else if (Operators.CompareString(key, StringTable.bOJ(), false) == 0)
			{
				num = Math.Round(row.n + row.r + row.S + row.P - row.af - row.L);
			}
			else if (Operators.CompareString(key, StringTable.bOj(), false) == 0)
			{
				num = row.Q + row.T;
			}
			else if (Operators.CompareString(key, StringTable.bOK(), false) == 0)
			{
				num = row.T - row.R;
			}
			else if (Operators.CompareString(key, StringTable.bOk(), false) == 0)
			{
				num = row.O + row.p + row.q + row.R + row.s;
			}
			else if (Operators.CompareString(key, StringTable.bOL(), false) == 0)
			{
				num = row.O + row.p;
			}
			else if (Operators.CompareString(key, StringTable.bOl(), false) == 0)
			{
				num = row.q + row.R + row.s;
			}
			else if (Operators.CompareString(key, StringTable.bOM(), false) == 0)
			{
				num = row.U;
			}
			else if (Operators.CompareString(key, StringTable.bOm(), false) == 0)
			{
				num = row.u + row.v + row.W;
			}
			else if (Operators.CompareString(key, StringTable.bON(), false) == 0)
			{
				num = row.v + row.W;
			}
			else if (Operators.CompareString(key, StringTable.bOn(), false) == 0)
			{
				num = row.u;
			}
			else if (Operators.CompareString(key, StringTable.bOO(), false) == 0)
			{
				num = Math.Round((row.aG > 0.0) ? row.aG : row.U, 2);
			}
			else if (Operators.CompareString(key, StringTable.bOo(), false) == 0)
			{
				// Divides by the snapshot's month number, or by 12 in January. Example: a bOO
				// metric of 900 in month 3 gives 300.
				int months = (this.Date().Month > 1) ? this.Date().Month : 12;
				num = Math.Round(this.ComputeMetric(StringTable.bOO()) / months, 2);
			}
			else if (Operators.CompareString(key, StringTable.bOP(), false) == 0)
			{
				num = row.ac;
			}
			else if (Operators.CompareString(key, StringTable.bOp(), false) == 0)
			{
				// Divides the bOH metric by the bOl metric, both computed from this same record.
				double num2 = this.ComputeMetric(StringTable.bOl());
				num = ((num2 != 0.0) ? Math.Round(this.ComputeMetric(StringTable.bOH()) / num2, 2) : 0.0);
			}
			else if (Operators.CompareString(key, StringTable.bOQ(), false) == 0)
			{
				double num3 = this.ComputeMetric(StringTable.bOl());
				num = ((num3 != 0.0) ? Math.Round(this.ComputeMetric(StringTable.bOg()) / num3, 2) : 0.0);
			}
			else if (Operators.CompareString(key, StringTable.bOq(), false) == 0)
			{
				double num4 = this.ComputeMetric(StringTable.bOk());
				num = ((num4 != 0.0) ? Math.Round((this.ComputeMetric(StringTable.bOC()) + this.ComputeMetric(StringTable.bOg())) / num4, 2) : 0.0);
			}
			else if (Operators.CompareString(key, StringTable.bOR(), false) == 0)
			{
				double num5 = this.ComputeMetric(StringTable.bOo());
				num = ((num5 != 0.0) ? Math.Round(this.ComputeMetric(StringTable.bOl()) / num5, 2) : 0.0);
			}
			else if (Operators.CompareString(key, StringTable.bOr(), false) == 0)
			{
				double num6 = this.ComputeMetric(StringTable.bOB());
				num = ((num6 != 0.0) ? Math.Round(this.ComputeMetric(StringTable.bOJ()) / num6, 2) : 0.0);
			}
			else if (Operators.CompareString(key, StringTable.bOS(), false) == 0)
			{
				double num7 = this.ComputeMetric(StringTable.bOc());
				num = ((num7 != 0.0) ? Math.Round((this.ComputeMetric(StringTable.bOJ()) - this.ComputeMetric(StringTable.bOC())) / num7, 2) : 0.0);
			}
			else if (Operators.CompareString(key, StringTable.bOs(), false) == 0)
			{
				double t = row.t;
				num = ((t != 0.0) ? Math.Round(row.R / t, 4) : 0.0);
			}
			else if (Operators.CompareString(key, StringTable.bOT(), false) == 0)
			{
				double num8 = this.ComputeMetric(StringTable.bOB());
				num = ((num8 != 0.0) ? Math.Round(this.ComputeMetric(StringTable.bOF()) / num8, 2) : 0.0);
			}
			else if (Operators.CompareString(key, StringTable.bOt(), false) == 0)
			{
				double num9 = this.ComputeMetric(StringTable.bOB());
				num = ((num9 != 0.0) ? Math.Round(this.ComputeMetric(StringTable.bOP()) / num9, 4) : 0.0);
			}
			else if (Operators.CompareString(key, StringTable.bOU(), false) == 0)
			{
				double num10 = this.ComputeMetric(StringTable.bOM());
				num = ((num10 != 0.0) ? Math.Round(this.ComputeMetric(StringTable.bOP()) / num10, 4) : 0.0);
			}
			else if (Operators.CompareString(key, StringTable.bOu(), false) == 0)
			{
				double num11 = row.R + row.q + row.s + row.Q;
				num = ((num11 != 0.0) ? Math.Round(this.ComputeMetric(StringTable.bOB()) / num11, 2) : 0.0);
			}
			else if (Operators.CompareString(key, StringTable.bOV(), false) == 0)
			{
				double num12 = row.R + row.q + row.s + row.Q;
				num = ((num12 != 0.0) ? Math.Round((row.K - row.H) / num12, 2) : 0.0);
			}
			else if (Operators.CompareString(key, StringTable.bOv(), false) == 0)
			{
				num = Math.Round(row.K - row.e - (row.Q + row.T - row.r), 2);
			}
			else if (Operators.CompareString(key, StringTable.bOW(), false) == 0)
			{
				double t2 = row.t;
				num = ((t2 != 0.0) ? Math.Round(row.R / row.t, 4) : 0.0);
			}
			else if (Operators.CompareString(key, StringTable.bOw(), false) == 0)
			{
				// This branch divides by t and returns 0 when t is zero.
				num = ((row.t != 0.0) ? Math.Round(row.R / row.t, 4) : 0.0);
			}
			else if (Operators.CompareString(key, StringTable.bOX(), false) == 0)
			{
				num = row.K;
			}
			else
			{
				// Only reached when no key matched; num is still 0 and is returned after the
				// message.
				MessageDisplay.ShowExceptionMessage(new Exception(StringTable.bOx() + key), null);
			}
			return num;
		}
	}
}
