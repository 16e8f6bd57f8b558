/*
 * Computes report figures (counts, sums of amounts, allocation shares, remaining balances and
 * rates) from holdings and allocation rows that a ReportBuilder fetches for a (category,
 * subCategory, date) key. Most public methods fetch rows for one key, filter or deduplicate them
 * with small nested predicate or collector classes, and aggregate them with LINQ. The Compute*
 * totals fan out over fixed lists of keys and call Batch, Row or SumAllocations for each one.
 * Static helpers work only on row sequences the caller passes in, while the nested DelegateCache
 * holds lazily created delegates that all instances share. Many aggregate methods rethrow failures
 * as DataAccessException, while the share and rate helpers turn failures into 0.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using AmaCore;
using App.Resources;
using AppointmentSync;
using DataAccess;
using DataSync;
using Microsoft.VisualBasic.CompilerServices;
using Reporting;
using log4net;
using static CreditorRegistry.CreditorRegistryDataSet;

namespace App.Reporting
{
	/// <summary>
	/// Exposed to COM by the attribute. The IValueCalculator members are implemented explicitly and
	/// forward to CalculateRateForAccount and CalculateRate.
	/// </summary>
	[ComVisible(true)]
	public class SalesReport : IValueCalculator
	{
		/// <summary>
		/// Built once from the assignment in the constructor, and the instance query methods fetch
		/// their rows through it. The static helpers never use it.
		/// </summary>
		private ReportBuilder reportBuilder;

		/// <summary>
		/// Kept for CalculateRateCore, which reads its PlanId, ScopeId and OwnerId to find the
		/// booking whose snapshots add to the rate.
		/// </summary>
		private Assignment assignment;

		/// <summary>
		/// Shared by all instances and by the static helpers. Most methods write an entry and an
		/// exit message through it at warning level.
		/// </summary>
		private static ILog log;

		/// <summary>
		/// Runs once before the type is first used, so the static helpers can log even when no
		/// instance exists.
		/// </summary>
		static SalesReport()
		{
			SalesReport.log = LogFactory.A();
		}

		/// <summary>
		/// The builder is created from the assignment, so each SalesReport is tied to one
		/// assignment for its whole life.
		/// </summary>
		public SalesReport(Assignment assignment)
		{
			this.reportBuilder = null;
			this.assignment = assignment;
			this.reportBuilder = new ReportBuilder(assignment);
		}

		/// <summary>
		/// Counts holdings for one key. A row without a supplier id counts once, and rows that have
		/// one count once per distinct SupplierId. With onlyCurrent the list query is used, and
		/// supplier rows are kept only when not verified and either Grade is null or City2 is
		/// empty. Otherwise the snapshot query is used and every supplier id is kept. Example: rows
		/// with no supplier, supplier S, supplier S and no supplier give 2 + 1 = 3.
		/// </summary>
		public int CountEligible(byte category, byte subCategory, DateTime date, bool onlyCurrent)
		{
			checked
			{
				int result;
				try
				{
					SalesReport.log.Warn((object)StringTable.dED());
					List<Guid> ids = new List<Guid>();
					int withoutSupplier = 0;
					int supplierCount = 0;
					IList<CreditorRegistryRow> holdings;
					if (onlyCurrent)
					{
						holdings = this.reportBuilder.GetHoldingsList(category, subCategory, date);
					}
					else
					{
						holdings = this.reportBuilder.GetHoldingsSnapshot(category, subCategory, date);
					}
					PendingIdFilter filter = null;
					using (IEnumerator<CreditorRegistryRow> enumerator = holdings.GetEnumerator())
					{
						while (enumerator.MoveNext())
						{
							CreditorRegistryRow current = enumerator.Current;
							// A row with a null Column45 has no SupplierId to read, so it is
							// counted directly instead of being deduplicated.
							if (!current.IsColumn45Null())
							{
								// FindIndex takes its predicate from this instance, so each row
								// needs its own filter. The Id copied from the previous filter is
								// replaced at once by the current SupplierId.
								filter = new PendingIdFilter(filter);
								filter.Id = current.SupplierId;
								// A supplier row that fails the onlyCurrent test is dropped
								// without being counted anywhere, not added to withoutSupplier.
								// The FindIndex check keeps ids distinct at the cost of a linear
								// scan per row.
								if ((!onlyCurrent || !current.IsVerified && (current.IsGradeNull() || string.IsNullOrEmpty(current.City2))) && ids.FindIndex(new Predicate<Guid>(filter.MatchesId)) == -1)
								{
									ids.Add(filter.Id);
								}
							}
							else
							{
								withoutSupplier++;
							}
						}
					}
					supplierCount = ids.Count;
					SalesReport.log.Warn((object)StringTable.dEd());
					// Both counts are ints in a checked block, so a sum above int.MaxValue throws
					// OverflowException, which the catch below wraps.
					result = withoutSupplier + supplierCount;
				}
				catch (Exception ex)
				{
					// Records the error in the Visual Basic runtime's Err state, then rethrows it
					// wrapped in DataAccessException with the original as the inner exception.
					ProjectData.SetProjectError(ex);
					Exception inner = ex;
					throw new DataAccessException(StringTable.afM(), inner);
				}
				return result;
			}
		}

		/// <summary>
		/// Adds CountEligible over ten fixed keys: (1,1), (2,1), (3,1..4) and (10,1..4), with one
		/// query each. Categories 41 to 50 are not part of this sum. An overflowing total throws
		/// OverflowException unwrapped, because only each CountEligible call has a catch.
		/// </summary>
		public int CountForAllCategories(DateTime date, bool onlyCurrent)
		{
			checked
			{
				int num = 0;
				num += this.CountEligible(1, 1, date, onlyCurrent);
				num += this.CountEligible(2, 1, date, onlyCurrent);
				num += this.CountEligible(3, 1, date, onlyCurrent);
				num += this.CountEligible(3, 2, date, onlyCurrent);
				num += this.CountEligible(3, 3, date, onlyCurrent);
				num += this.CountEligible(3, 4, date, onlyCurrent);
				num += this.CountEligible(10, 1, date, onlyCurrent);
				num += this.CountEligible(10, 2, date, onlyCurrent);
				num += this.CountEligible(10, 3, date, onlyCurrent);
				return num + this.CountEligible(10, 4, date, onlyCurrent);
			}
		}

		/// <summary>
		/// Counts the active holdings for one key after passing them through
		/// ReportBuilder.ExcludeLinks, always with true as the fourth argument to
		/// GetActiveHoldings. Any failure, including one from the builder, is rethrown as
		/// DataAccessException.
		/// </summary>
		public long CountRecords(byte category, byte subCategory, DateTime date)
		{
			long result;
			try
			{
				SalesReport.log.Warn((object)StringTable.dEE());
				long num = (long)ReportBuilder.ExcludeLinks((IEnumerable<CreditorRegistryRow>)this.reportBuilder.GetActiveHoldings(category, subCategory, date, true)).Count<CreditorRegistryRow>();
				SalesReport.log.Warn((object)StringTable.dEe());
				result = num;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception inner = ex;
				throw new DataAccessException(StringTable.dEF(), inner);
			}
			return result;
		}

		/// <summary>
		/// Counts the matched link rows that pass DelegateCache.IsActiveRecord. Unlike the counts
		/// above it has no try block, so builder errors pass through unwrapped. The int count is
		/// widened to long.
		/// </summary>
		public long CountActiveRecords(byte category, byte subCategory, DateTime date, bool onlyCurrent)
		{
			SalesReport.log.Warn((object)StringTable.dEf());
			List<CreditorRow> links = this.reportBuilder.GetMatchedLinks(category, subCategory, date, onlyCurrent);
			Func<CreditorRow, bool> predicate;
			// The delegate is created on first use and stored in a static field, so later calls
			// and other instances reuse it instead of allocating a new one.
			if ((predicate = DelegateCache.ActiveRecordFilter) == null)
			{
				predicate = (DelegateCache.ActiveRecordFilter = new Func<CreditorRow, bool>(DelegateCache.Instance.IsActiveRecord));
			}
			int result = links.Where<CreditorRow>(predicate).Count<CreditorRow>();
			SalesReport.log.Warn((object)StringTable.dEG());
			return result;
		}

		/// <summary>
		/// Collects matched links for sixteen keys, (1,1), (2,1), (3,1..4), (41,1), (42,1),
		/// (43,1..4) and (44,1..4), and counts the distinct values of GetRecordId. A record that
		/// appears under several keys therefore counts once; for example, values g1, g2, g1 give 2.
		/// No exceptions are wrapped here.
		/// </summary>
		public long CountDistinctIds(DateTime date, bool onlyCurrent)
		{
			List<CreditorRow> links = new List<CreditorRow>();
			links.AddRange((IEnumerable<CreditorRow>)this.reportBuilder.GetMatchedLinks(1, 1, date, onlyCurrent));
			links.AddRange((IEnumerable<CreditorRow>)this.reportBuilder.GetMatchedLinks(2, 1, date, onlyCurrent));
			links.AddRange((IEnumerable<CreditorRow>)this.reportBuilder.GetMatchedLinks(3, 1, date, onlyCurrent));
			links.AddRange((IEnumerable<CreditorRow>)this.reportBuilder.GetMatchedLinks(3, 2, date, onlyCurrent));
			links.AddRange((IEnumerable<CreditorRow>)this.reportBuilder.GetMatchedLinks(3, 3, date, onlyCurrent));
			links.AddRange((IEnumerable<CreditorRow>)this.reportBuilder.GetMatchedLinks(3, 4, date, onlyCurrent));
			links.AddRange((IEnumerable<CreditorRow>)this.reportBuilder.GetMatchedLinks(41, 1, date, onlyCurrent));
			links.AddRange((IEnumerable<CreditorRow>)this.reportBuilder.GetMatchedLinks(42, 1, date, onlyCurrent));
			links.AddRange((IEnumerable<CreditorRow>)this.reportBuilder.GetMatchedLinks(43, 1, date, onlyCurrent));
			links.AddRange((IEnumerable<CreditorRow>)this.reportBuilder.GetMatchedLinks(43, 2, date, onlyCurrent));
			links.AddRange((IEnumerable<CreditorRow>)this.reportBuilder.GetMatchedLinks(43, 3, date, onlyCurrent));
			links.AddRange((IEnumerable<CreditorRow>)this.reportBuilder.GetMatchedLinks(43, 4, date, onlyCurrent));
			links.AddRange((IEnumerable<CreditorRow>)this.reportBuilder.GetMatchedLinks(44, 1, date, onlyCurrent));
			links.AddRange((IEnumerable<CreditorRow>)this.reportBuilder.GetMatchedLinks(44, 2, date, onlyCurrent));
			links.AddRange((IEnumerable<CreditorRow>)this.reportBuilder.GetMatchedLinks(44, 3, date, onlyCurrent));
			links.AddRange((IEnumerable<CreditorRow>)this.reportBuilder.GetMatchedLinks(44, 4, date, onlyCurrent));
			Func<CreditorRow, Guid> keySelector;
			if ((keySelector = DelegateCache.RecordIdSelector) == null)
			{
				keySelector = (DelegateCache.RecordIdSelector = new Func<CreditorRow, Guid>(DelegateCache.Instance.GetRecordId));
			}
			return (long)links.Select<CreditorRow, Guid>(keySelector).Distinct<Guid>().Count<Guid>();
		}

		/// <summary>
		/// Works like CountDistinctIds but over ten keys, with category 10 in place of 41 to 44,
		/// and always with onlyCurrent false.
		/// </summary>
		public long CountDistinctIdsUnfiltered(DateTime date)
		{
			List<CreditorRow> links = new List<CreditorRow>();
			links.AddRange((IEnumerable<CreditorRow>)this.reportBuilder.GetMatchedLinks(1, 1, date, false));
			links.AddRange((IEnumerable<CreditorRow>)this.reportBuilder.GetMatchedLinks(2, 1, date, false));
			links.AddRange((IEnumerable<CreditorRow>)this.reportBuilder.GetMatchedLinks(3, 1, date, false));
			links.AddRange((IEnumerable<CreditorRow>)this.reportBuilder.GetMatchedLinks(3, 2, date, false));
			links.AddRange((IEnumerable<CreditorRow>)this.reportBuilder.GetMatchedLinks(3, 3, date, false));
			links.AddRange((IEnumerable<CreditorRow>)this.reportBuilder.GetMatchedLinks(3, 4, date, false));
			links.AddRange((IEnumerable<CreditorRow>)this.reportBuilder.GetMatchedLinks(10, 1, date, false));
			links.AddRange((IEnumerable<CreditorRow>)this.reportBuilder.GetMatchedLinks(10, 2, date, false));
			links.AddRange((IEnumerable<CreditorRow>)this.reportBuilder.GetMatchedLinks(10, 3, date, false));
			links.AddRange((IEnumerable<CreditorRow>)this.reportBuilder.GetMatchedLinks(10, 4, date, false));
			Func<CreditorRow, Guid> keySelector;
			if ((keySelector = DelegateCache.RecordKeySelector) == null)
			{
				keySelector = (DelegateCache.RecordKeySelector = new Func<CreditorRow, Guid>(DelegateCache.Instance.GetRecordKey));
			}
			return (long)links.Select<CreditorRow, Guid>(keySelector).Distinct<Guid>().Count<Guid>();
		}

		/// <summary>
		/// Sums one amount per holding row for one key. Each call creates a fresh collector with an
		/// empty SeenIds list, so duplicates are suppressed only within this call's rows, in the
		/// order the query returns them. onlyCurrent picks the list query with GetAmountOncePerId,
		/// otherwise the snapshot query with GetAmountOncePerSale. Example: Fee2 100 and 50 under
		/// supplier S plus 30 with no supplier give 100 + 0 + 30 = 130.
		/// </summary>
		public decimal Batch(byte category, byte subCategory, DateTime date, bool onlyCurrent)
		{
			decimal result;
			try
			{
				SaleAmountCollector collector = new SaleAmountCollector();
				SalesReport.log.WarnFormat(StringTable.dEg(), new object[] { category, subCategory, date, onlyCurrent, StringTable.CachedString785() });
				decimal num = 0m;
				collector.SeenIds = new List<Guid>();
				if (onlyCurrent)
				{
					num = ((IEnumerable<CreditorRegistryRow>)this.reportBuilder.GetHoldingsList(category, subCategory, date)).Sum<CreditorRegistryRow>(new Func<CreditorRegistryRow, decimal>(collector.GetAmountOncePerId));
				}
				else
				{
					num = ((IEnumerable<CreditorRegistryRow>)this.reportBuilder.GetHoldingsSnapshot(category, subCategory, date)).Sum<CreditorRegistryRow>(new Func<CreditorRegistryRow, decimal>(collector.GetAmountOncePerSale));
				}
				SalesReport.log.WarnFormat(StringTable.dEH(), new object[] { category, subCategory, date, onlyCurrent, StringTable.CachedString785() });
				result = num;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception inner = ex;
				throw new DataAccessException(StringTable.aff(), inner);
			}
			return result;
		}

		/// <summary>
		/// Works like Batch but through CollectorContext. With onlyCurrent false, a row that is not
		/// rank 1 adds Fee2 only when its StartDate2 is on or before date and its Identifier equals
		/// its ProfileId, and adds 0 otherwise.
		/// </summary>
		public decimal Row(byte category, byte subCategory, DateTime date, bool onlyCurrent)
		{
			// The date is held in a CutoffDate so that GetUniqueAmountWithin can compare each row
			// against it.
			CutoffDate cutoff = new CutoffDate();
			cutoff.Date = date;
			decimal result;
			try
			{
				CollectorContext context = new CollectorContext();
				context.Context = cutoff;
				SalesReport.log.WarnFormat(StringTable.dEg(), new object[] { category, subCategory, context.Context.Date, onlyCurrent, StringTable.CachedString785() });
				decimal num = 0m;
				context.SeenIds = new List<Guid>();
				if (onlyCurrent)
				{
					num = ((IEnumerable<CreditorRegistryRow>)this.reportBuilder.GetHoldingsList(category, subCategory, context.Context.Date)).Sum<CreditorRegistryRow>(new Func<CreditorRegistryRow, decimal>(context.GetUniqueAmount));
				}
				else
				{
					num = ((IEnumerable<CreditorRegistryRow>)this.reportBuilder.GetHoldingsSnapshot(category, subCategory, context.Context.Date)).Sum<CreditorRegistryRow>(new Func<CreditorRegistryRow, decimal>(context.GetUniqueAmountWithin));
				}
				SalesReport.log.WarnFormat(StringTable.dEH(), new object[] { category, subCategory, context.Context.Date, onlyCurrent, StringTable.CachedString785() });
				result = num;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception inner = ex;
				throw new DataAccessException(StringTable.aff(), inner);
			}
			return result;
		}

		/// <summary>
		/// Sums the Amount of the allocation lots for one key whose AltId equals the ProfileId of
		/// at least one holding of the same key, and returns the sum as a double. Lots are fetched
		/// with the subCategory mapped by AmountQueries.MapStatusToCode, and the third argument is
		/// true only for key (3,3).
		/// </summary>
		public double SumAllocations(byte category, byte subCategory, DateTime date, bool onlyCurrent)
		{
			double result;
			try
			{
				SalesReport.log.WarnFormat(StringTable.dEh(), new object[]
				{
					category,
					subCategory,
					date.ToString(StringTable.ci()),
					onlyCurrent,
					StringTable.CachedString785()
				});
				IList<CreditorRow2> lots = ReportBuilder.ExcludeLinks((IEnumerable<CreditorRow2>)this.reportBuilder.GetCachedLots(category, AmountQueries.MapStatusToCode((long)category, (long)subCategory), category == 3 & subCategory == 3, date));
				List<CreditorRow2> matched = new List<CreditorRow2>();
				checked
				{
					// Holdings are queried only when there are lots, so an empty lot list returns
					// 0 without a second query.
					if (lots.Count > 0)
					{
						IList<CreditorRegistryRow> holdings;
						if (onlyCurrent)
						{
							holdings = this.reportBuilder.GetHoldingsList(category, subCategory, date);
						}
						else
						{
							holdings = this.reportBuilder.GetHoldingsSnapshot(category, subCategory, date);
						}
						PayerFilter filter = null;
						using (IEnumerator<CreditorRow2> enumerator = lots.GetEnumerator())
						{
							while (enumerator.MoveNext())
							{
								CreditorRow2 current = enumerator.Current;
								filter = new PayerFilter(filter);
								filter.PayerId = current.AltId;
								// Each lot is added at most once, however many holdings share its
								// payer. Where and Count scan all holdings for every lot, so the
								// cost grows with lots times holdings.
								if (holdings.Where(new Func<CreditorRegistryRow, bool>(filter.MatchesPayer)).Count<CreditorRegistryRow>() > 0)
								{
									matched.Add(current);
								}
							}
						}
					}
					List<CreditorRow2> matchedList = matched.ToList<CreditorRow2>();
					Func<CreditorRow2, decimal> selector;
					if ((selector = DelegateCache.AllocationAmountSelector) == null)
					{
						selector = (DelegateCache.AllocationAmountSelector = new Func<CreditorRow2, decimal>(DelegateCache.Instance.GetAllocationAmount));
					}
					// An empty matched list sums to 0. The decimal total is converted to double
					// only at the end, so rounding happens once.
					decimal num = matchedList.Sum(selector);
					SalesReport.log.WarnFormat(StringTable.dEI(), new object[]
					{
						category,
						subCategory,
						date.ToString(StringTable.ci()),
						onlyCurrent,
						StringTable.CachedString785()
					});
					result = Convert.ToDouble(num);
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception inner = ex;
				throw new DataAccessException(StringTable.aHI(), inner);
			}
			return result;
		}

		/// <summary>
		/// Adds Batch results for a category. With subCategory above 0 only that key is used;
		/// otherwise the switch picks a fixed set of sub-categories for the category. The excluded
		/// sub-category, if given, is then subtracted. Example: category 3 with excludedSubCategory
		/// 2 sums subs 1 to 4 and then subtracts Batch(3,2), giving subs 1, 3 and 4 at the cost of
		/// one extra query.
		/// </summary>
		public decimal ComputeSalesTotal(byte category, DateTime date, bool onlyCurrent, byte excludedSubCategory = 0, byte subCategory = 0)
		{
			decimal num = 0m;
			checked
			{
				byte result;
				try
				{
					SalesReport.log.Warn((object)StringTable.dEi());
					if (subCategory > 0)
					{
						num += this.Batch(category, subCategory, date, onlyCurrent);
					}
					else
					{
						result = category;
						switch (result)
						{
						// Categories with a single sub-category use sub-category 1 only.
						case 1:
						case 2:
						case 41:
						case 42:
							num += this.Batch(category, 1, date, onlyCurrent);
							break;
						case 3:
						case 10:
						case 43:
						case 44:
							num += this.Batch(category, 1, date, onlyCurrent);
							num += this.Batch(category, 2, date, onlyCurrent);
							num += this.Batch(category, 3, date, onlyCurrent);
							num += this.Batch(category, 4, date, onlyCurrent);
							break;
						// Category 4 sums the keys of categories 41 to 44 instead of any key of
						// its own.
						case 4:
							num += this.Batch(41, 1, date, onlyCurrent);
							num += this.Batch(42, 1, date, onlyCurrent);
							num += this.Batch(43, 1, date, onlyCurrent);
							num += this.Batch(43, 2, date, onlyCurrent);
							num += this.Batch(43, 3, date, onlyCurrent);
							num += this.Batch(43, 4, date, onlyCurrent);
							num += this.Batch(44, 1, date, onlyCurrent);
							num += this.Batch(44, 2, date, onlyCurrent);
							num += this.Batch(44, 3, date, onlyCurrent);
							num += this.Batch(44, 4, date, onlyCurrent);
							break;
						// Category 50 sums sub-categories 1 to 4. Any other category adds nothing,
						// so the total is 0 before any exclusion.
						default:
							if (result == 50)
							{
								num += this.Batch(category, 1, date, onlyCurrent);
								num += this.Batch(category, 2, date, onlyCurrent);
								num += this.Batch(category, 3, date, onlyCurrent);
								num += this.Batch(category, 4, date, onlyCurrent);
							}
							break;
						}
					}
					// The exclusion is applied whether or not subCategory was given.
					if (excludedSubCategory > 0)
					{
						num -= this.Batch(category, excludedSubCategory, date, onlyCurrent);
					}
					SalesReport.log.Warn((object)StringTable.dEJ());
				}
				catch (Exception ex)
				{
					ProjectData.SetProjectError(ex);
					Exception inner = ex;
					throw new DataAccessException(StringTable.aff(), inner);
				}
				return num;
			}
		}

		/// <summary>
		/// Uses the same fan-out as ComputeSalesTotal, but each key is summed by Row. Row's
		/// snapshot branch also checks each row's start date against date and its Identifier
		/// against its ProfileId.
		/// </summary>
		public decimal ComputeNetSalesTotal(byte category, DateTime date, bool onlyCurrent, byte excludedSubCategory = 0, byte subCategory = 0)
		{
			decimal num = 0m;
			checked
			{
				byte result;
				try
				{
					SalesReport.log.Warn((object)StringTable.dEi());
					if (subCategory > 0)
					{
						num += this.Row(category, subCategory, date, onlyCurrent);
					}
					else
					{
						result = category;
						switch (result)
						{
						case 1:
						case 2:
						case 41:
						case 42:
							num += this.Row(category, 1, date, onlyCurrent);
							break;
						case 3:
						case 10:
						case 43:
						case 44:
							num += this.Row(category, 1, date, onlyCurrent);
							num += this.Row(category, 2, date, onlyCurrent);
							num += this.Row(category, 3, date, onlyCurrent);
							num += this.Row(category, 4, date, onlyCurrent);
							break;
						case 4:
							num += this.Row(41, 1, date, onlyCurrent);
							num += this.Row(42, 1, date, onlyCurrent);
							num += this.Row(43, 1, date, onlyCurrent);
							num += this.Row(43, 2, date, onlyCurrent);
							num += this.Row(43, 3, date, onlyCurrent);
							num += this.Row(43, 4, date, onlyCurrent);
							num += this.Row(44, 1, date, onlyCurrent);
							num += this.Row(44, 2, date, onlyCurrent);
							num += this.Row(44, 3, date, onlyCurrent);
							num += this.Row(44, 4, date, onlyCurrent);
							break;
						default:
							if (result == 50)
							{
								num += this.Row(category, 1, date, onlyCurrent);
								num += this.Row(category, 2, date, onlyCurrent);
								num += this.Row(category, 3, date, onlyCurrent);
								num += this.Row(category, 4, date, onlyCurrent);
							}
							break;
						}
					}
					if (excludedSubCategory > 0)
					{
						num -= this.Row(category, excludedSubCategory, date, onlyCurrent);
					}
					SalesReport.log.Warn((object)StringTable.dEJ());
				}
				catch (Exception ex)
				{
					ProjectData.SetProjectError(ex);
					Exception inner = ex;
					throw new DataAccessException(StringTable.aff(), inner);
				}
				return num;
			}
		}

		/// <summary>
		/// Uses the same fan-out over SumAllocations and returns a double. Its parameters come in a
		/// different order from the decimal totals and have no defaults. The switch handles only
		/// categories 1, 2, 3, 10, 4 and 50, so categories 41 to 44 passed directly add nothing
		/// unless subCategory is set.
		/// </summary>
		public double ComputeSalesTotalAsDouble(byte category, DateTime date, byte excludedSubCategory, byte subCategory, bool onlyCurrent)
		{
			double num = 0.0;
			checked
			{
				byte result;
				try
				{
					SalesReport.log.Warn((object)StringTable.dEj());
					if (subCategory > 0)
					{
						num += this.SumAllocations(category, subCategory, date, onlyCurrent);
					}
					else
					{
						result = category;
						switch (result)
						{
						case 1:
						case 2:
							num += this.SumAllocations(category, 1, date, onlyCurrent);
							break;
						case 3:
						case 10:
							num += this.SumAllocations(category, 1, date, onlyCurrent);
							num += this.SumAllocations(category, 2, date, onlyCurrent);
							num += this.SumAllocations(category, 3, date, onlyCurrent);
							num += this.SumAllocations(category, 4, date, onlyCurrent);
							break;
						case 4:
							num += this.SumAllocations(41, 1, date, onlyCurrent);
							num += this.SumAllocations(42, 1, date, onlyCurrent);
							num += this.SumAllocations(43, 1, date, onlyCurrent);
							num += this.SumAllocations(43, 2, date, onlyCurrent);
							num += this.SumAllocations(43, 3, date, onlyCurrent);
							num += this.SumAllocations(43, 4, date, onlyCurrent);
							num += this.SumAllocations(44, 1, date, onlyCurrent);
							num += this.SumAllocations(44, 2, date, onlyCurrent);
							num += this.SumAllocations(44, 3, date, onlyCurrent);
							num += this.SumAllocations(44, 4, date, onlyCurrent);
							break;
						default:
							if (result == 50)
							{
								num += this.SumAllocations(category, 1, date, onlyCurrent);
								num += this.SumAllocations(category, 2, date, onlyCurrent);
								num += this.SumAllocations(category, 3, date, onlyCurrent);
								num += this.SumAllocations(category, 4, date, onlyCurrent);
							}
							break;
						}
					}
					if (excludedSubCategory > 0)
					{
						num -= this.SumAllocations(category, excludedSubCategory, date, onlyCurrent);
					}
					SalesReport.log.Warn((object)StringTable.dEK());
				}
				catch (Exception ex)
				{
					ProjectData.SetProjectError(ex);
					Exception inner = ex;
					throw new DataAccessException(StringTable.aHI(), inner);
				}
				return num;
			}
		}

		/// <summary>
		/// When ColE is set and ParentId equals RegistryId, returns GetAllocationShare, the ratio
		/// of the row's Amount to a Batch total. Any other row returns its stored Total.
		/// </summary>
		public decimal GetAllocationValue(CreditorRow2 row, byte category, byte subCategory)
		{
			decimal result = 0m;
			SalesReport.log.Warn((object)StringTable.dEk());
			if (!row.IsColENull() && row.ParentId == row.RegistryId)
			{
				result = this.GetAllocationShare(row, category, subCategory);
			}
			else
			{
				result = row.Total;
			}
			SalesReport.log.Warn((object)StringTable.dEL());
			return result;
		}

		/// <summary>
		/// When ColE is null or ParentId equals RegistryId, computes the remaining amount through
		/// CalculateRemainingAmountForAccount, stopping at this row's RegistryId. Otherwise returns
		/// the stored Balance. The test differs from GetAllocationValue: a null ColE goes to the
		/// calculation here but to Total there.
		/// </summary>
		public decimal GetAllocationBalance(CreditorRow2 row, IEnumerable<CreditorRow2> allocations, IEnumerable<CreditorRegistryRow> holdings, DateTime from, DateTime to, bool includeOpenEnded = false)
		{
			decimal result = 0m;
			SalesReport.log.Warn((object)StringTable.dEl());
			if (row.IsColENull() || row.ParentId == row.RegistryId)
			{
				result = SalesReport.CalculateRemainingAmountForAccount(allocations, holdings, from, to, row.RegistryId, includeOpenEnded);
			}
			else
			{
				result = row.Balance;
			}
			SalesReport.log.Warn((object)StringTable.dEM());
			return result;
		}

		/// <summary>
		/// Divides the row's Amount by a Batch total taken at the row's CreatedDate with
		/// onlyCurrent false. For categories 3, 10, 43, 44 and 50 the divisor is the sum of
		/// sub-categories 1 to 4 and subCategory is ignored; other categories use the given key.
		/// Example: Amount 25 with sub totals 40, 30, 20 and 10 gives 25 / 100 = 0.25.
		/// </summary>
		public decimal GetAllocationShare(CreditorRow2 row, byte category, byte subCategory)
		{
			SalesReport.log.Warn((object)StringTable.dEm());
			decimal result;
			try
			{
				decimal total = 0m;
				switch (category)
				{
				case 3:
				case 10:
				case 43:
				case 44:
				case 50:
					total += this.Batch(category, 1, row.CreatedDate, false);
					total += this.Batch(category, 2, row.CreatedDate, false);
					total += this.Batch(category, 3, row.CreatedDate, false);
					total += this.Batch(category, 4, row.CreatedDate, false);
					result = row.Amount / total;
					break;
				default:
					result = row.Amount / this.Batch(category, subCategory, row.CreatedDate, false);
					break;
				}
			}
			catch (Exception ex)
			{
				// Any failure returns 0 and clears the Err state, including DivideByZeroException
				// for a zero total and DataAccessException from Batch. Callers never see an error
				// from here.
				ProjectData.SetProjectError(ex);
				decimal num = 0m;
				ProjectData.ClearProjectError();
				result = num;
			}
			SalesReport.log.Warn((object)StringTable.dEN());
			return result;
		}

		/// <summary>
		/// Starts from the Fee2 of one chosen holding and subtracts the Amount of each allocation
		/// whose CreatedDate is on or before from and whose ModifiedDate is on or before to.
		/// Example: Fee2 1000 with in-range allocations of 200 and 300 gives 500. When no holding
		/// is chosen the result is 0.
		/// </summary>
		public static decimal CalculateRemainingAmount(IEnumerable<CreditorRow2> allocations, IEnumerable<CreditorRegistryRow> holdings, DateTime from, DateTime to)
		{
			DateRangeFilter range = null;
			range = new DateRangeFilter(range);
			range.From = from;
			range.To = to;
			SalesReport.log.Warn((object)StringTable.dEn());
			IEnumerable<CreditorRegistryRow> candidates = null;
			// Only the first holding decides the filter. If it is inactive, every holding is a
			// candidate; if its StatusCode passes IsInMidRange, the candidates are those ending on
			// or before from; otherwise they are those starting on or before from. An empty
			// sequence falls to the last branch and yields no candidates, and a deferred sequence
			// is re-run by each Count and ElementAtOrDefault.
			if (holdings.Count<CreditorRegistryRow>() > 0 && !holdings.ElementAtOrDefault(0).IsActive)
			{
				candidates = holdings;
			}
			else if (holdings.Count<CreditorRegistryRow>() > 0 && AmountQueries.IsInMidRange((long)holdings.ElementAtOrDefault(0).StatusCode))
			{
				candidates = holdings.Where(new Func<CreditorRegistryRow, bool>(range.IsBeforeStart));
			}
			else
			{
				candidates = holdings.Where(new Func<CreditorRegistryRow, bool>(range.IsBeforeFrom));
			}
			// The first candidate left after ExcludeLinks is used, and the others are ignored.
			CreditorRegistryRow holding = ReportBuilder.ExcludeLinks(candidates).ElementAtOrDefault(0);
			decimal result;
			if (holding == null)
			{
				result = 0.0m;
			}
			else
			{
				decimal remaining = holding.Fee2;
				IEnumerable<CreditorRow2> inRange = allocations.Where(new Func<CreditorRow2, bool>(range.IsInRange));
				inRange = ReportBuilder.ExcludeLinks(inRange);
				using (IEnumerator<CreditorRow2> enumerator = inRange.GetEnumerator())
				{
					while (enumerator.MoveNext())
					{
						CreditorRow2 current = enumerator.Current;
						remaining -= current.Amount;
					}
				}
				SalesReport.log.Warn((object)StringTable.dEO());
				result = remaining;
			}
			return result;
		}

		/// <summary>
		/// Works like CalculateRemainingAmount, with three differences. Holdings with a null Title
		/// always pass the start-date filter, includeOpenEnded drops the lower date bound on
		/// allocations, and allocations are subtracted in CreatedDate order, stopping right after
		/// the first whose RegistryId equals accountId. Example: Fee2 1000 with ordered allocations
		/// of 100, 200 (accountId) and 300 gives 700. If accountId never appears, every in-period
		/// allocation is subtracted.
		/// </summary>
		public static decimal CalculateRemainingAmountForAccount(IEnumerable<CreditorRow2> allocations, IEnumerable<CreditorRegistryRow> holdings, DateTime from, DateTime to, Guid accountId, bool includeOpenEnded = false)
		{
			OpenDateRangeFilter period = null;
			period = new OpenDateRangeFilter(period);
			period.From = from;
			period.To = to;
			period.IncludeOpenEnded = includeOpenEnded;
			SalesReport.log.Warn((object)StringTable.dEo());
			IEnumerable<CreditorRegistryRow> candidates = null;
			if (holdings.Count<CreditorRegistryRow>() > 0 && !holdings.ElementAtOrDefault(0).IsActive)
			{
				candidates = holdings;
			}
			else if (holdings.Count<CreditorRegistryRow>() > 0 && AmountQueries.IsInMidRange((long)holdings.ElementAtOrDefault(0).StatusCode))
			{
				candidates = holdings.Where(new Func<CreditorRegistryRow, bool>(period.IsStartedBy));
			}
			else
			{
				candidates = holdings.Where(new Func<CreditorRegistryRow, bool>(period.IsActiveAt));
			}
			CreditorRegistryRow holding = ReportBuilder.ExcludeLinks(candidates).ElementAtOrDefault(0);
			decimal result;
			if (holding == null)
			{
				result = 0m;
			}
			else
			{
				decimal remaining = holding.Fee2;
				IEnumerable<CreditorRow2> inPeriod = allocations.Where(new Func<CreditorRow2, bool>(period.IsInPeriod));
				Func<CreditorRow2, DateTime> keySelector;
				if ((keySelector = DelegateCache.AllocationDateSelector) == null)
				{
					keySelector = (DelegateCache.AllocationDateSelector = new Func<CreditorRow2, DateTime>(DelegateCache.Instance.GetAllocationDate));
				}
				// Enumerable.OrderBy is stable, so allocations with equal CreatedDate keep the
				// order that ExcludeLinks returns.
				inPeriod = ReportBuilder.ExcludeLinks(inPeriod).OrderBy(keySelector);
				using (IEnumerator<CreditorRow2> enumerator = inPeriod.GetEnumerator())
				{
					while (enumerator.MoveNext())
					{
						CreditorRow2 current = enumerator.Current;
						remaining -= current.Amount;
						if (current.RegistryId == accountId)
						{
							// This early return skips the closing log message.
							return remaining;
						}
					}
				}
				SalesReport.log.Warn((object)StringTable.dEP());
				result = remaining;
			}
			return result;
		}

		/// <summary>
		/// Sets the account's Rate to its Balance divided by the Fee2 of one holding, or sets
		/// Column8 null when there are no holdings. The holding is the first whose Identifier and
		/// ProfileId both equal id; failing that, the first inactive one whose ProfileId equals id;
		/// failing that, the first holding.
		/// </summary>
		public static void ApplyRateOfReturn(CreditorAccountRow account, Guid id, IEnumerable<CreditorRegistryRow> holdings)
		{
			AccountFilter filter = new AccountFilter();
			filter.Id = id;
			SalesReport.log.Warn((object)StringTable.dEp());
			if (!holdings.Any<CreditorRegistryRow>())
			{
				account.SetColumn8Null();
				return;
			}
			CreditorRegistryRow holding = holdings.FirstOrDefault(new Func<CreditorRegistryRow, bool>(filter.MatchesBothIds));
			if (holding == null)
			{
				holding = holdings.FirstOrDefault(new Func<CreditorRegistryRow, bool>(filter.MatchesUnpaidId));
				if (holding == null)
				{
					holding = holdings.ElementAtOrDefault(0);
				}
			}
			double num = 0.0;
			try
			{
				// A zero Fee2 makes the decimal division throw DivideByZeroException. It is caught
				// and the rate becomes 0, which is then stored because 0 is finite.
				num = Convert.ToDouble(account.Balance / holding.Fee2);
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				num = 0.0;
				ProjectData.ClearProjectError();
			}
			if (double.IsInfinity(num) || double.IsNaN(num))
			{
				account.SetColumn8Null();
			}
			else
			{
				account.Rate = num;
			}
			SalesReport.log.Warn((object)StringTable.dEQ());
		}

		/// <summary>
		/// Picks the holdings whose SupplierId equals id. When the first of them is active, only
		/// those starting on or before the account's Date are kept. The first one left after
		/// ExcludeLinks supplies the Fee2 for Rate = Balance / Fee2.
		/// </summary>
		public static void ApplyRateOfReturnByPeriod(CreditorAccountRow account, Guid id, IEnumerable<CreditorRegistryRow> holdings)
		{
			AccountDateFilter filter = new AccountDateFilter();
			filter.Id = id;
			SalesReport.log.Warn((object)StringTable.dEq());
			filter.Cutoff = account.Date;
			IEnumerable<CreditorRegistryRow> matches = holdings.Where(new Func<CreditorRegistryRow, bool>(filter.MatchesAccountId));
			if (matches.Count<CreditorRegistryRow>() > 0 && matches.ElementAtOrDefault(0).IsActive)
			{
				matches = matches.Where(new Func<CreditorRegistryRow, bool>(filter.IsBeforeCutoff));
			}
			CreditorRegistryRow holding = ReportBuilder.ExcludeLinks(matches).ElementAtOrDefault(0);
			double num = 0.0;
			try
			{
				// If no holding remains, reading Fee2 from null throws. Like a zero Fee2, this is
				// caught below and Rate is set to 0.
				num = Convert.ToDouble(account.Balance / holding.Fee2);
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				num = 0.0;
				ProjectData.ClearProjectError();
			}
			if (double.IsInfinity(num) || double.IsNaN(num))
			{
				account.SetColumn8Null();
			}
			else
			{
				account.Rate = num;
			}
			SalesReport.log.Warn((object)StringTable.dER());
		}

		/// <summary>
		/// Limits every sub-total to one account. A Guid.Empty accountId gives the same result as
		/// CalculateRate, because CalculateRateCore treats it as no filter.
		/// </summary>
		public double CalculateRateForAccount(Guid accountId, DateTime date)
		{
			SalesReport.log.Warn((object)StringTable.dEr());
			double result = this.CalculateRateCore(date, accountId);
			SalesReport.log.Warn((object)StringTable.dES());
			return result;
		}

		/// <summary>
		/// Passes Guid.Empty, which CalculateRateCore turns into a null id list, so no account
		/// filter applies.
		/// </summary>
		public double CalculateRate(DateTime date)
		{
			return this.CalculateRateCore(date, Guid.Empty);
		}

		/// <summary>
		/// The explicit interface members only forward, so interface callers get the same values as
		/// callers of the public methods.
		/// </summary>
		double IValueCalculator.ComputeValue(Guid accountId, DateTime date)
		{
			return this.CalculateRateForAccount(accountId, date);
		}

		double IValueCalculator.ComputeValue(DateTime date)
		{
			return this.CalculateRate(date);
		}

		/// <summary>
		/// Adds CalculateCategoryRate over 24 fixed keys, with each sub-category mapped through
		/// AmountQueries.MapStatusToCode. It then adds CalculateSnapshotRate for every document
		/// snapshot of the booking found from the assignment at date. Ids is either null, meaning
		/// no filter, or a one-element array holding accountId.
		/// </summary>
		private double CalculateRateCore(DateTime date, Guid accountId)
		{
			SalesReport.log.Warn((object)StringTable.dEs());
			// The holder carries this instance and the ids into the Sum delegate below, because
			// CalculateSnapshotRate is an instance method that takes the ids as an argument.
			BatchIdsHolder holder = new BatchIdsHolder();
			holder.Owner = this;
			holder.Ids = null;
			if (accountId != Guid.Empty)
			{
				holder.Ids = new Guid[] { accountId };
			}
			double num = 0.0;
			num += this.CalculateCategoryRate(date, 1, AmountQueries.MapStatusToCode(1L, 1L), holder.Ids);
			num += this.CalculateCategoryRate(date, 2, AmountQueries.MapStatusToCode(2L, 1L), holder.Ids);
			num += this.CalculateCategoryRate(date, 3, AmountQueries.MapStatusToCode(3L, 1L), holder.Ids);
			num += this.CalculateCategoryRate(date, 3, AmountQueries.MapStatusToCode(3L, 2L), holder.Ids);
			num += this.CalculateCategoryRate(date, 3, AmountQueries.MapStatusToCode(3L, 3L), holder.Ids);
			num += this.CalculateCategoryRate(date, 3, AmountQueries.MapStatusToCode(3L, 4L), holder.Ids);
			num += this.CalculateCategoryRate(date, 10, AmountQueries.MapStatusToCode(10L, 1L), holder.Ids);
			num += this.CalculateCategoryRate(date, 10, AmountQueries.MapStatusToCode(10L, 2L), holder.Ids);
			num += this.CalculateCategoryRate(date, 10, AmountQueries.MapStatusToCode(10L, 3L), holder.Ids);
			num += this.CalculateCategoryRate(date, 10, AmountQueries.MapStatusToCode(10L, 4L), holder.Ids);
			num += this.CalculateCategoryRate(date, 41, AmountQueries.MapStatusToCode(41L, 1L), holder.Ids);
			num += this.CalculateCategoryRate(date, 42, AmountQueries.MapStatusToCode(42L, 1L), holder.Ids);
			num += this.CalculateCategoryRate(date, 43, AmountQueries.MapStatusToCode(43L, 1L), holder.Ids);
			num += this.CalculateCategoryRate(date, 43, AmountQueries.MapStatusToCode(43L, 2L), holder.Ids);
			num += this.CalculateCategoryRate(date, 43, AmountQueries.MapStatusToCode(43L, 3L), holder.Ids);
			num += this.CalculateCategoryRate(date, 43, AmountQueries.MapStatusToCode(43L, 4L), holder.Ids);
			num += this.CalculateCategoryRate(date, 44, AmountQueries.MapStatusToCode(44L, 1L), holder.Ids);
			num += this.CalculateCategoryRate(date, 44, AmountQueries.MapStatusToCode(44L, 2L), holder.Ids);
			num += this.CalculateCategoryRate(date, 44, AmountQueries.MapStatusToCode(44L, 3L), holder.Ids);
			num += this.CalculateCategoryRate(date, 44, AmountQueries.MapStatusToCode(44L, 4L), holder.Ids);
			byte category = 50;
			num += this.CalculateCategoryRate(date, category, AmountQueries.MapStatusToCode((long)category, 1L), holder.Ids);
			num += this.CalculateCategoryRate(date, category, AmountQueries.MapStatusToCode((long)category, 2L), holder.Ids);
			num += this.CalculateCategoryRate(date, category, AmountQueries.MapStatusToCode((long)category, 3L), holder.Ids);
			num += this.CalculateCategoryRate(date, category, AmountQueries.MapStatusToCode((long)category, 4L), holder.Ids);
			Guid planId = this.assignment.PlanId;
			Guid scopeId = this.assignment.ScopeId;
			Guid ownerId = this.assignment.OwnerId;
			IDbTransaction transaction = null;
			Guid bookingId = ProcedureService.FindBookingId(planId, scopeId, ownerId, transaction);
			RecordCollection records = new RecordCollection(bookingId, date, Guid.Empty, null);
			// Each snapshot from the booking's record collection at date adds its own Stage1 total
			// through the holder.
			num += records.Records().Sum(new Func<DocumentSnapshot, double>(holder.CalculateBatchRate));
			SalesReport.log.Warn((object)StringTable.dET());
			return num;
		}

		/// <summary>
		/// Totals one key at Stage0. Holdings come from the builder's cache and are kept only when
		/// IsExempt, and the cached lots are fetched with false as the third argument. subCategory
		/// arrives already mapped by MapStatusToCode.
		/// </summary>
		private double CalculateCategoryRate(DateTime date, byte category, byte subCategory, IEnumerable<Guid> ids = null)
		{
			SalesReport.log.Warn((object)StringTable.dEt());
			IEnumerable<CreditorRegistryRow> holdings = this.reportBuilder.GetCachedHoldings(category, subCategory, date);
			IEnumerable<CreditorRegistryRow> allHoldings = holdings;
			Func<CreditorRegistryRow, bool> predicate;
			if ((predicate = DelegateCache.HasFlagFilter) == null)
			{
				predicate = (DelegateCache.HasFlagFilter = new Func<CreditorRegistryRow, bool>(DelegateCache.Instance.HasFlag));
			}
			holdings = allHoldings.Where(predicate);
			IEnumerable<CreditorRow2> lots = this.reportBuilder.GetCachedLots(category, subCategory, false, date);
			double result = ReportBuilder.ComputeTotal(ProcedureStage.Stage0, holdings, lots, ids);
			SalesReport.log.Warn((object)StringTable.dEU());
			return result;
		}

		/// <summary>
		/// Totals one snapshot at Stage1. Entries from its item summaries are kept only when
		/// IsActive, and its postings are turned into allocation rows and materialized before
		/// ReportBuilder.ComputeTotal sees them.
		/// </summary>
		private double CalculateSnapshotRate(DocumentSnapshot snapshot, IEnumerable<Guid> ids = null)
		{
			SalesReport.log.Warn((object)StringTable.dEu());
			List<ReportRow> items = snapshot.BuildItemSummaries();
			Func<ReportRow, CreditorRegistryRow> selector;
			if ((selector = DelegateCache.EntrySelector) == null)
			{
				selector = (DelegateCache.EntrySelector = new Func<ReportRow, CreditorRegistryRow>(DelegateCache.Instance.GetEntry));
			}
			IEnumerable<CreditorRegistryRow> source = items.Select(selector);
			IEnumerable<CreditorRegistryRow> allEntries = source;
			Func<CreditorRegistryRow, bool> predicate;
			if ((predicate = DelegateCache.PrimaryFilter) == null)
			{
				predicate = (DelegateCache.PrimaryFilter = new Func<CreditorRegistryRow, bool>(DelegateCache.Instance.IsPrimary));
			}
			source = allEntries.Where(predicate);
			List<LedgerEntry> postings = snapshot.BuildPostings();
			Func<LedgerEntry, CreditorRow2> selector2;
			if ((selector2 = DelegateCache.AllocationSelector) == null)
			{
				selector2 = (DelegateCache.AllocationSelector = new Func<LedgerEntry, CreditorRow2>(DelegateCache.Instance.GetAllocation));
			}
			List<CreditorRow2> list = postings.Select(selector2).ToList<CreditorRow2>();
			double result = ReportBuilder.ComputeTotal(ProcedureStage.Stage1, source, list, ids);
			SalesReport.log.Warn((object)StringTable.dEV());
			return result;
		}

		/// <summary>
		/// Equality predicate for List.FindIndex in CountEligible. The copy constructor carries
		/// over the previous Id, which the caller overwrites at once.
		/// </summary>
		internal sealed class PendingIdFilter
		{
			public Guid Id;

			public PendingIdFilter(PendingIdFilter other)
			{
				if (other != null)
				{
					this.Id = other.Id;
				}
			}

			[SpecialName]
			internal bool MatchesId(Guid id)
			{
				return id == this.Id;
			}
		}

		/// <summary>
		/// Holds one shared instance whose methods back the SalesReport lambdas. Its static fields
		/// cache each delegate after first use, and a field stays null until the SalesReport method
		/// that uses it first runs.
		/// </summary>
		[Serializable]
		internal sealed class DelegateCache
		{
			public static readonly DelegateCache Instance;

			public static Func<CreditorRow, bool> ActiveRecordFilter;

			public static Func<CreditorRow, Guid> RecordIdSelector;

			public static Func<CreditorRow, Guid> RecordKeySelector;

			public static Func<CreditorRow2, decimal> AllocationAmountSelector;

			public static Func<CreditorRow2, DateTime> AllocationDateSelector;

			public static Func<CreditorRegistryRow, bool> HasFlagFilter;

			public static Func<ReportRow, CreditorRegistryRow> EntrySelector;

			public static Func<CreditorRegistryRow, bool> PrimaryFilter;

			public static Func<LedgerEntry, CreditorRow2> AllocationSelector;

			static DelegateCache()
			{
				DelegateCache.Instance = new DelegateCache();
			}

			/// <summary>
			/// Keeps rows that are not preferred and that have either a null Value8 or an empty E
			/// string.
			/// </summary>
			[SpecialName]
			internal bool IsActiveRecord(CreditorRow row)
			{
				return (row.IsValue8Null() || string.IsNullOrEmpty(row.E)) && !row.IsPreferred;
			}

			[SpecialName]
			internal Guid GetRecordId(CreditorRow row)
			{
				return row.a;
			}

			/// <summary>
			/// GetRecordId and GetRecordKey return the same column, so the two distinct counts
			/// deduplicate on the same value.
			/// </summary>
			[SpecialName]
			internal Guid GetRecordKey(CreditorRow row)
			{
				return row.a;
			}

			[SpecialName]
			internal decimal GetAllocationAmount(CreditorRow2 row)
			{
				return row.Amount;
			}

			[SpecialName]
			internal DateTime GetAllocationDate(CreditorRow2 row)
			{
				return row.CreatedDate;
			}

			[SpecialName]
			internal bool HasFlag(CreditorRegistryRow row)
			{
				return row.IsExempt;
			}

			[SpecialName]
			internal CreditorRegistryRow GetEntry(ReportRow item)
			{
				return item.Source();
			}

			[SpecialName]
			internal bool IsPrimary(CreditorRegistryRow row)
			{
				return row.IsActive;
			}

			[SpecialName]
			internal CreditorRow2 GetAllocation(LedgerEntry entry)
			{
				return entry.Record();
			}
		}

		/// <summary>
		/// Stateful selector for Batch. SeenIds must be set to a new list before summing; it
		/// records the supplier ids already counted so that each one contributes once.
		/// </summary>
		internal sealed class SaleAmountCollector
		{
			public List<Guid> SeenIds;

			/// <summary>
			/// Returns 0 for a verified row or a repeated supplier id, and otherwise marks the id
			/// as seen. A counted row gives its ledger balance when Column41 is set and Rank is 1,
			/// using DateTime.Now rather than the report date, and gives Fee2 otherwise. Rows
			/// without a supplier id skip the duplicate check and are always counted.
			/// </summary>
			[SpecialName]
			internal decimal GetAmountOncePerId(CreditorRegistryRow row)
			{
				checked
				{
					decimal result;
					if (!row.IsColumn45Null())
					{
						SaleIdFilter filter = new SaleIdFilter();
						filter.Id = row.SupplierId;
						if (this.SeenIds.FindIndex(new Predicate<Guid>(filter.MatchesId)) == -1 && !row.IsVerified)
						{
							this.SeenIds.Add(filter.Id);
						}
						else
						{
							result = 0m;
							return result;
						}
					}
					if (!row.IsColumn41Null() && row.Rank == 1)
					{
						result = LedgerRepository.GetBalance(row.Identifier, DateTime.Now, row.ProfileId, true);
					}
					else
					{
						result = row.Fee2;
					}
					return result;
				}
			}

			/// <summary>
			/// Computes the same value as GetAmountOncePerId, through a separate filter class.
			/// </summary>
			[SpecialName]
			internal decimal GetAmountOncePerSale(CreditorRegistryRow row)
			{
				checked
				{
					decimal result;
					if (!row.IsColumn45Null())
					{
						SaleIdFilterAlt filter = new SaleIdFilterAlt();
						filter.Id = row.SupplierId;
						if (this.SeenIds.FindIndex(new Predicate<Guid>(filter.MatchesId)) == -1 && !row.IsVerified)
						{
							this.SeenIds.Add(filter.Id);
						}
						else
						{
							result = 0m;
							return result;
						}
					}
					if (!row.IsColumn41Null() && row.Rank == 1)
					{
						result = LedgerRepository.GetBalance(row.Identifier, DateTime.Now, row.ProfileId, true);
					}
					else
					{
						result = row.Fee2;
					}
					return result;
				}
			}
		}

		/// <summary>
		/// Guid equality predicate used by GetAmountOncePerId.
		/// </summary>
		internal sealed class SaleIdFilter
		{
			public Guid Id;

			[SpecialName]
			internal bool MatchesId(Guid id)
			{
				return id == this.Id;
			}
		}

		/// <summary>
		/// The same equality test, used by GetAmountOncePerSale.
		/// </summary>
		internal sealed class SaleIdFilterAlt
		{
			public Guid Id;

			[SpecialName]
			internal bool MatchesId(Guid id)
			{
				return id == this.Id;
			}
		}

		/// <summary>
		/// Collector for Row. SeenIds works as in SaleAmountCollector, and Context supplies the
		/// cutoff date.
		/// </summary>
		internal sealed class CollectorContext
		{
			public List<Guid> SeenIds;

			public CutoffDate Context;

			/// <summary>
			/// Computes the same value as SaleAmountCollector.GetAmountOncePerId.
			/// </summary>
			[SpecialName]
			internal decimal GetUniqueAmount(CreditorRegistryRow row)
			{
				checked
				{
					decimal result;
					if (!row.IsColumn45Null())
					{
						AllocationIdFilter filter = new AllocationIdFilter();
						filter.Id = row.SupplierId;
						if (this.SeenIds.FindIndex(new Predicate<Guid>(filter.MatchesAllocationId)) == -1 && !row.IsVerified)
						{
							this.SeenIds.Add(filter.Id);
						}
						else
						{
							result = 0m;
							return result;
						}
					}
					if (!row.IsColumn41Null() && row.Rank == 1)
					{
						result = LedgerRepository.GetBalance(row.Identifier, DateTime.Now, row.ProfileId, true);
					}
					else
					{
						result = row.Fee2;
					}
					return result;
				}
			}

			/// <summary>
			/// Works like GetUniqueAmount, but a row that is not rank 1 adds Fee2 only if its
			/// StartDate2 is on or before the cutoff and its Identifier equals its ProfileId. A row
			/// that fails this still leaves its supplier id marked as seen, so later rows of that
			/// supplier also give 0. For example, a row starting one day after the cutoff gives 0.
			/// </summary>
			[SpecialName]
			internal decimal GetUniqueAmountWithin(CreditorRegistryRow row)
			{
				decimal result;
				checked
				{
					if (!row.IsColumn45Null())
					{
						Calculator filter = new Calculator();
						filter.Id = row.SupplierId;
						if (this.SeenIds.FindIndex(new Predicate<Guid>(filter.MatchesItemId)) == -1 && !row.IsVerified)
						{
							this.SeenIds.Add(filter.Id);
						}
						else
						{
							result = 0m;
							return result;
						}
					}
					if (!row.IsColumn41Null() && row.Rank == 1)
					{
						result = LedgerRepository.GetBalance(row.Identifier, DateTime.Now, row.ProfileId, true);
					}
					else if (DateTime.Compare(row.StartDate2, this.Context.Date) <= 0 && row.Identifier == row.ProfileId)
					{
						result = row.Fee2;
					}
					else
					{
						result = 0m;
					}
				}
				return result;
			}
		}

		/// <summary>
		/// Guid equality predicate used by GetUniqueAmount.
		/// </summary>
		internal sealed class AllocationIdFilter
		{
			public Guid Id;

			[SpecialName]
			internal bool MatchesAllocationId(Guid id)
			{
				return id == this.Id;
			}
		}

		/// <summary>
		/// Guid equality predicate used by GetUniqueAmountWithin.
		/// </summary>
		internal sealed class Calculator
		{
			public Guid Id;

			[SpecialName]
			internal bool MatchesItemId(Guid id)
			{
				return id == this.Id;
			}
		}

		/// <summary>
		/// Wraps the cutoff so that Row can hand it to CollectorContext as one shared object.
		/// </summary>
		internal sealed class CutoffDate
		{
			public DateTime Date;
		}

		/// <summary>
		/// Matches holdings whose ProfileId equals the lot's AltId in SumAllocations. The copy
		/// constructor carries over the previous value, which the caller overwrites at once.
		/// </summary>
		internal sealed class PayerFilter
		{
			public Guid PayerId;

			public PayerFilter(PayerFilter other)
			{
				if (other != null)
				{
					this.PayerId = other.PayerId;
				}
			}

			[SpecialName]
			internal bool MatchesPayer(CreditorRegistryRow row)
			{
				return row.ProfileId == this.PayerId;
			}
		}

		/// <summary>
		/// Date predicates for CalculateRemainingAmount. From and To are set before any predicate
		/// is used, and every test includes equality.
		/// </summary>
		internal sealed class DateRangeFilter
		{
			public DateTime From;

			public DateTime To;

			public DateRangeFilter(DateRangeFilter other)
			{
				if (other != null)
				{
					this.From = other.From;
					this.To = other.To;
				}
			}

			/// <summary>
			/// Compares the holding's EndDate, not a start date, with From.
			/// </summary>
			[SpecialName]
			internal bool IsBeforeStart(CreditorRegistryRow row)
			{
				return DateTime.Compare(row.EndDate, this.From) <= 0;
			}

			[SpecialName]
			internal bool IsBeforeFrom(CreditorRegistryRow row)
			{
				return DateTime.Compare(row.StartDate2, this.From) <= 0;
			}

			/// <summary>
			/// Both bounds are upper bounds: CreatedDate must not be after From, and ModifiedDate
			/// must not be after To.
			/// </summary>
			[SpecialName]
			internal bool IsInRange(CreditorRow2 row)
			{
				return DateTime.Compare(row.CreatedDate, this.From) <= 0 && DateTime.Compare(row.ModifiedDate, this.To) <= 0;
			}
		}

		/// <summary>
		/// Date predicates for CalculateRemainingAmountForAccount, filled in before use.
		/// </summary>
		internal sealed class OpenDateRangeFilter
		{
			public DateTime From;

			public bool IncludeOpenEnded;

			public DateTime To;

			public OpenDateRangeFilter(OpenDateRangeFilter other)
			{
				if (other != null)
				{
					this.From = other.From;
					this.IncludeOpenEnded = other.IncludeOpenEnded;
					this.To = other.To;
				}
			}

			[SpecialName]
			internal bool IsStartedBy(CreditorRegistryRow row)
			{
				return DateTime.Compare(row.EndDate, this.From) <= 0;
			}

			/// <summary>
			/// A row with a null Title passes regardless of its dates.
			/// </summary>
			[SpecialName]
			internal bool IsActiveAt(CreditorRegistryRow row)
			{
				return row.IsTitleNull() || DateTime.Compare(row.StartDate2, this.From) <= 0;
			}

			/// <summary>
			/// IncludeOpenEnded removes the CreatedDate test, while the ModifiedDate test always
			/// applies.
			/// </summary>
			[SpecialName]
			internal bool IsInPeriod(CreditorRow2 row)
			{
				return (this.IncludeOpenEnded || DateTime.Compare(row.CreatedDate, this.From) <= 0) && DateTime.Compare(row.ModifiedDate, this.To) <= 0;
			}
		}

		/// <summary>
		/// Holding predicates for ApplyRateOfReturn, tried in order: first a row whose two ids both
		/// equal Id, then an inactive row whose ProfileId equals Id.
		/// </summary>
		internal sealed class AccountFilter
		{
			public Guid Id;

			[SpecialName]
			internal bool MatchesBothIds(CreditorRegistryRow row)
			{
				return row.Identifier == this.Id && row.ProfileId == this.Id;
			}

			[SpecialName]
			internal bool MatchesUnpaidId(CreditorRegistryRow row)
			{
				return row.ProfileId == this.Id && !row.IsActive;
			}
		}

		/// <summary>
		/// Holding predicates for ApplyRateOfReturnByPeriod. Cutoff is taken from the account's
		/// Date.
		/// </summary>
		internal sealed class AccountDateFilter
		{
			public Guid Id;

			public DateTime Cutoff;

			/// <summary>
			/// A row with a null Column45 has no SupplierId to compare, so it never matches.
			/// </summary>
			[SpecialName]
			internal bool MatchesAccountId(CreditorRegistryRow row)
			{
				return !row.IsColumn45Null() && row.SupplierId == this.Id;
			}

			[SpecialName]
			internal bool IsBeforeCutoff(CreditorRegistryRow row)
			{
				return DateTime.Compare(row.StartDate2, this.Cutoff) <= 0;
			}
		}

		/// <summary>
		/// Closure for CalculateRateCore. It forwards each snapshot to the owner's
		/// CalculateSnapshotRate with the same id filter used for the category totals.
		/// </summary>
		internal sealed class BatchIdsHolder
		{
			public Guid[] Ids;

			public SalesReport Owner;

			[SpecialName]
			internal double CalculateBatchRate(DocumentSnapshot snapshot)
			{
				return this.Owner.CalculateSnapshotRate(snapshot, this.Ids);
			}
		}
	}
}
