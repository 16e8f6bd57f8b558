/*
 * Builds banded summary and detail rows for an assignment's report, along with the row loading and
 * filtering helpers behind them. BuildSummary walks a band table chosen by GetBands and totals
 * each band through SalesReport. FillSubRows and CreateMarker attach sub-band markers, and
 * BuildDetailRows adds per-creditor tracks. The detail rows draw on LoadHoldings, LoadSortedLinks
 * and LoadLots, whose results pass through the ExcludeLinks overloads to drop rows that point at
 * another row in the same set. Instance members cache those loads per assignment and split
 * holdings by the plan rows read in the constructor.
 */
using App.Data4;
using App.Reporting;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.InteropServices;
using static CreditorRegistry.CreditorRegistryDataSet;

namespace Reporting
{
	/// <summary>
	/// ComVisible exposes the public members of this class to COM clients as well as .NET callers.
	/// </summary>
	[ComVisible(true)]
	public class ReportBuilder
	{
		protected static log4net.ILog Log = log4net.LogManager.GetLogger(typeof(ReportBuilder));

		/// <summary>
		/// BuildSummary iterates bands in this order, so the subtotal emitted after band 3/4 holds
		/// the top-level bands listed before it (1, 2 and 3).
		/// </summary>
		public static Package[] DefaultBands = new Package[9]
		{
			new Package(1, 0, 0, StringTable.Band1Title()),
			new Package(2, 0, 0, StringTable.Band2Title()),
			new Package(3, 0, 0, StringTable.Band3Title()),
			new Package(3, 1, 0, StringTable.Band3Sub1Title()),
			new Package(3, 2, 0, StringTable.Band3Sub2Title()),
			new Package(3, 3, 0, StringTable.Band3Sub3Title()),
			new Package(3, 4, 0, StringTable.Band3Sub4Title()),
			new Package(4, 0, 0, StringTable.Band4Title()),
			new Package(50, 0, 0, StringTable.Band50Title())
		};

		/// <summary>
		/// Used when the debtor has a default debtor. Major code 10 takes the plain band 3 titles,
		/// and code 3 gets the extended titles. In this order the subtotal after 3/4 covers bands
		/// 1, 2, 10 and 3.
		/// </summary>
		public static Package[] ExtendedBands = new Package[14]
		{
			new Package(1, 0, 0, StringTable.Band1Title()),
			new Package(2, 0, 0, StringTable.Band2Title()),
			new Package(10, 0, 0, StringTable.Band3Title()),
			new Package(10, 1, 0, StringTable.Band3Sub1Title()),
			new Package(10, 2, 0, StringTable.Band3Sub2Title()),
			new Package(10, 3, 0, StringTable.Band3Sub3Title()),
			new Package(10, 4, 0, StringTable.Band3Sub4Title()),
			new Package(3, 0, 0, StringTable.ExtendedBand3Title()),
			new Package(3, 1, 0, StringTable.ExtendedBand3Sub1Title()),
			new Package(3, 2, 0, StringTable.ExtendedBand3Sub2Title()),
			new Package(3, 3, 0, StringTable.ExtendedBand3Sub3Title()),
			new Package(3, 4, 0, StringTable.ExtendedBand3Sub4Title()),
			new Package(4, 0, 0, StringTable.Band4Title()),
			new Package(50, 0, 0, StringTable.Band50Title())
		};

		public static Slot[] PresetTiers = new Slot[5]
		{
			new Slot(3, 2, -1, Guid.Empty),
			new Slot(3, 1, -1, RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Joint)),
			new Slot(10, 2, -1, Guid.Empty),
			new Slot(10, 1, -1, RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Joint)),
			new Slot(2, 1, 2, Guid.Empty)
		};

		/// <summary>
		/// Supplies RecordId, ScopeId, OwnerId and the permission checks used by every load and
		/// visibility decision.
		/// </summary>
		private Assignment assignment;

		/// <summary>
		/// Per-instance memo of loaded row lists, keyed by BuildCacheKey. Entries are never
		/// removed, so data changed after the first load is not seen by this instance.
		/// </summary>
		private Hashtable cache;

		/// <summary>
		/// Registry rows loaded once in the constructor. GetActiveHoldings matches holdings to
		/// these rows by ProfileId to decide whether each holding is active.
		/// </summary>
		private List<CreditorRegistryRow> plannedRows;

		/// <summary>
		/// Guid.Empty marks "not resolved yet" for ResolveGuid.
		/// </summary>
		private Guid resolvedGuid;

		protected internal ReportBuilder(Assignment assignment)
		{
			cache = new Hashtable();
			plannedRows = new List<CreditorRegistryRow>();
			resolvedGuid = Guid.Empty;
			this.assignment = assignment;
			CreditorRegistryDataSet dataSet = new CreditorRegistryDataSet();
			// Fills a fresh data set for the assignment's record. Only its Registry table is kept,
			// copied into plannedRows below.
			AmountQueries.LoadWithDeclension(assignment.RecordId, dataSet, 0, 0, false, false, true, null);
			foreach (CreditorRegistryRow current in dataSet.Registry)
			{
				plannedRows.Add(current);
			}
		}

		private static Package[] GetBands(Guid debtorId)
		{
			Package[] result;
			// The debtor id alone picks the band table, so the same assignment can get a different
			// layout for a different debtor.
			if (DebtorRepository.HasDefaultDebtor(debtorId, null))
			{
				result = ExtendedBands;
			}
			else
			{
				Package[] array = DefaultBands;
				result = array;
			}
			return result;
		}

		private IList<CreditorRow> GetCachedLinks(byte code, byte subCode, DateTime date)
		{
			// The key holds the code, the sub-code and the short date string, so calls on the same
			// day with different times share one entry.
			string key = this.BuildCacheKey(StringTable.LinksCacheKey(), code, subCode, date);
			if (!cache.Contains(key))
			{
				cache.Add(key, LoadSortedLinks(assignment, code, subCode, date));
			}
			return (IList<CreditorRow>)cache[key];
		}

		protected internal IList<CreditorRow2> GetCachedLots(byte code, byte subCode, bool withLabels, DateTime date)
		{
			// withLabels is not part of the key, so a cached list is returned regardless of the
			// flag passed on later calls.
			string key = this.BuildCacheKey(StringTable.LotsCacheKey(), code, subCode, date);
			if (!cache.Contains(key))
			{
				cache.Add(key, LoadLots(assignment, code, subCode, withLabels, date, false, null));
			}
			return (IList<CreditorRow2>)cache[key];
		}

		protected internal IList<CreditorRegistryRow> GetCachedHoldings(byte code, byte subCode, DateTime date)
		{
			string key = this.BuildCacheKey(StringTable.HoldingsCacheKey(), code, subCode, date);
			if (!cache.Contains(key))
			{
				// The list comes from LoadHoldings and is not passed through ExcludeLinks. Callers
				// filter it themselves when needed.
				cache.Add(key, LoadHoldings(assignment, code, subCode, date, null));
			}
			return (IList<CreditorRegistryRow>)cache[key];
		}

		protected internal Guid ResolveGuid()
		{
			// Runs the lookup only once. If both FindActiveId and ScopeId give Guid.Empty, the
			// lookup repeats on every call.
			if (resolvedGuid == Guid.Empty)
			{
				resolvedGuid = ProcedureService.FindActiveId(assignment.ScopeId);
				if (resolvedGuid == Guid.Empty)
				{
					// Falls back to the assignment's own scope when no active procedure id is
					// found.
					resolvedGuid = assignment.ScopeId;
				}
			}
			return resolvedGuid;
		}

		public static List<Package> BuildSummary(Assignment assignment, DateTime date, bool inThousands, Guid debtorId, bool includeDetails = false)
		{
			double num = 0.0;
			double num2 = 0.0;
			// Divider is 1000 when inThousands, else 1. For example, a band total of 2,500,000
			// becomes 2500.
			int divider = Conversions.ToInteger(Interaction.IIf(inThousands, 1000, 1));
			List<Package> list = new List<Package>();
			SalesReport report = new SalesReport(assignment);
			Package[] array = GetBands(debtorId);
			foreach (Package band in array)
			{
				// Each band's values are written into the object Recalculate returns, which is
				// then filled and added to the result.
				Package item = band.Recalculate();
				byte revision = band.Revision;
				// Completed comes from the double overload and Total from the decimal overload.
				// Both are divided by the same divider.
				item.Completed = report.ComputeSalesTotalAsDouble(band.Major, date, revision, band.Minor, false) / divider;
				((Progress)item).Total = Convert.ToDouble(decimal.Divide(report.ComputeSalesTotal(band.Major, date, false, revision, band.Minor), new decimal(divider)));
				((Progress)item).Recalculate();
				// Only top-level bands (Minor 0) feed the running totals, so sub-bands are not
				// counted twice in the subtotal and total.
				if (band.Minor == 0)
				{
					num += ((Progress)item).Total;
					num2 += item.Completed;
				}
				// Bands 4, 41 to 44 and 50 are processed only when ShowTotals is set. All other
				// bands are always processed.
				if ((band.Major != 4 && (band.Major < 41 || band.Major > 44) && band.Major != 50) || assignment.ShowTotals)
				{
					// Top-level bands are always listed. Sub-bands of 3 need CanPrint, and
					// sub-bands of 10 need DataAccess. Sub-row and detail filling below still runs
					// for a hidden sub-band.
					if (((band.Major != 3 || assignment.CanPrint()) && (band.Major != 10 || assignment.DataAccess())) || band.Minor <= 0)
					{
						list.Add(item);
					}
					// Only top-level packages get marker tags. Sub-band packages keep whatever
					// Tags they already had.
					if (item.Minor == 0)
					{
						FillSubRows(report, item, date);
					}
					// Bands 1 and 2 get detail tracks whenever the matching permission holds.
					// Sub-bands of 10 and 3 get them only when includeDetails is true.
					if ((band.Major == 1 && assignment.CanEdit()) || (band.Major == 2 && assignment.CanView()) || (band.Major == 10 && assignment.DataAccess() && band.Minor > 0 && includeDetails) || (band.Major == 3 && assignment.CanPrint() && band.Minor > 0 && includeDetails))
					{
						item.Tracks.AddRange(BuildDetailRows(assignment, date, band.Major, band.Minor, divider, StringTable.DetailRowsPrefix()));
					}
					if (band.Major == 3 && band.Minor == 4)
					{
						// Emits the running totals as they stand once the last sub-band of code 3
						// is reached. In ExtendedBands this row comes after the code-10 group too.
						list.Add(Package.Create(StringTable.SubtotalTitle(), num, num2));
					}
				}
			}
			if (assignment.ShowTotals)
			{
				// The grand total sums every top-level band, including 4 and 50.
				list.Add(Package.Create(StringTable.TotalTitle(), num, num2));
			}
			return list;
		}

		public static void FillSubRows(SalesReport report, Package package, DateTime date)
		{
			package.Tags.Clear();
			// Tags are cleared first, so repeated calls replace the markers instead of appending
			// them. Majors not listed here end up with no tags.
			switch (package.Major)
			{
				case 1:
				case 2:
					package.Tags.Add(CreateMarker(report, package.Major, 1, date));
					break;
				case 3:
				case 10:
					package.Tags.Add(CreateMarker(report, package.Major, 1, date));
					package.Tags.Add(CreateMarker(report, package.Major, 2, date));
					package.Tags.Add(CreateMarker(report, package.Major, 3, date));
					package.Tags.Add(CreateMarker(report, package.Major, 4, date));
					break;
				// Band 4 is built from codes 41 to 44. CreateMarker relabels each of these markers
				// through MapSubCode.
				case 4:
					package.Tags.Add(CreateMarker(report, 41, 1, date));
					package.Tags.Add(CreateMarker(report, 42, 1, date));
					package.Tags.Add(CreateMarker(report, 43, 1, date));
					package.Tags.Add(CreateMarker(report, 43, 2, date));
					package.Tags.Add(CreateMarker(report, 43, 3, date));
					package.Tags.Add(CreateMarker(report, 43, 4, date));
					package.Tags.Add(CreateMarker(report, 44, 1, date));
					package.Tags.Add(CreateMarker(report, 44, 2, date));
					package.Tags.Add(CreateMarker(report, 44, 3, date));
					package.Tags.Add(CreateMarker(report, 44, 4, date));
					break;
				case 50:
					package.Tags.Add(CreateMarker(report, package.Major, 1, date));
					package.Tags.Add(CreateMarker(report, package.Major, 2, date));
					package.Tags.Add(CreateMarker(report, package.Major, 3, date));
					package.Tags.Add(CreateMarker(report, package.Major, 4, date));
					break;
			}
		}

		private static Marker CreateMarker(SalesReport report, byte code, byte subCode, DateTime date)
		{
			byte b = subCode;
			// The remapped value only labels the marker. The sales queries below still use the
			// original code and sub-code.
			if (code >= 41 && code <= 44)
			{
				b = MapSubCode(code, subCode);
			}
			Marker obj = new Marker(b)
			{
				Completed = report.SumAllocations(code, subCode, date, false),
				Total = Convert.ToDouble(report.Batch(code, subCode, date, false))
			};
			obj.Recalculate();
			return obj;
		}

		public static byte MapSubCode(byte code, byte subCode)
		{
			byte result;
			switch (code)
			{
				case 41:
					// Code 41 always maps to 11 and code 42 to 21, whatever the sub-code.
					result = 11;
					break;
				case 42:
					result = 21;
					break;
				case 43:
					// For example, code 43 with sub-code 2 gives 32. checked throws
					// OverflowException if the sum exceeds 255.
					result = checked((byte)(30 + subCode));
					break;
				default:
					// Every code other than 41 to 43, including 44, takes this branch. For
					// example, 44 with sub-code 3 gives 43.
					result = checked((byte)(40 + subCode));
					break;
			}
			return result;
		}

		public static List<Track> BuildDetailRows(Assignment assignment, DateTime date, byte code, byte subCode, int divider, string prefix = "")
		{
			List<Track> list = new List<Track>();
			List<CreditorRegistryRow> holdings = new List<CreditorRegistryRow>();
			List<CreditorRegistryRow> allHoldings = new List<CreditorRegistryRow>();
			List<CreditorRow> links = new List<CreditorRow>();
			List<CreditorRow2> lots = new List<CreditorRow2>();
			// For sub-code 3 of these codes, the holdings from CollectRows are replaced by a
			// direct LoadByKind query with the mapped status code. That query skips the sorting
			// and ExcludeLinks filtering done in CollectRows.
			if (subCode == 3 && (code == 3 || code == 10 || code == 43 || code == 44))
			{
				CollectRows(assignment, code, subCode, date, holdings, allHoldings, links, lots);
				CreditorRegistryDataSet dataSet = new CreditorRegistryDataSet();
				AmountQueries.LoadByKind(assignment.RecordId, code, (int)AmountQueries.MapStatusToCode((long)code, (long)subCode), date, dataSet, false, false, null);
				holdings = dataSet.Registry.ToList();
			}
			else
			{
				CollectRows(assignment, code, subCode, date, holdings, allHoldings, links, lots);
			}
			// Tracks suppliers already emitted, so holdings that share a supplier produce one
			// combined track.
			List<Guid> processedSuppliers = new List<Guid>();
			foreach (CreditorRegistryRow holding in holdings)
			{
				// Only holdings that are not yet active at the date (no ordinal, or created after
				// it) produce tracks.
				if (holding.IsOrdinalNull() || DateTime.Compare(holding.Created, date) > 0)
				{
					Guid profileId = holding.ProfileId;
					if (holding.Identifier != holding.ProfileId)
					{
						// allHoldings is loaded without a date cap, so the parent is found even if
						// it starts later. A child whose parent is already active at the date is
						// skipped.
						CreditorRegistryRow parent = allHoldings.FirstOrDefault(row => row.Identifier == profileId);
						if (parent != null && !parent.IsOrdinalNull() && DateTime.Compare(parent.Created, date) <= 0)
						{
							continue;
						}
					}
					// This list also includes code 50, which the reload above leaves out. Here the
					// lots are reloaded per holding from the ledger, replacing those from
					// CollectRows.
					if (subCode == 3 && (code == 3 || code == 10 || code == 43 || code == 44 || code == 50))
					{
						if (holding.IsGroupNull())
						{
							continue;
						}
						CreditorRegistryDataSet lotData = new CreditorRegistryDataSet();
						LedgerRepository.FillByGuidAndDate(holding.Identifier, date, lotData, null);
						lots = lotData.Creditors2.ToList();
					}
					string label = string.Empty;
					if (!holding.IsColumn45Null())
					{
						Guid supplierId = holding.SupplierId;
						// Only the first holding of each supplier builds a track. Later holdings
						// of the same supplier are silently passed over.
						if (processedSuppliers.FindIndex(id => id == supplierId) == -1)
						{
							processedSuppliers.Add(supplierId);
							// The label joins the creditor codes of every holding with this
							// supplier, separated by LocalText487. For codes A and B it is A, then
							// the separator, then B.
							foreach (CreditorRegistryRow sameSupplier in holdings.FindAll(row => !row.IsColumn45Null() && row.SupplierId.Equals(holding.SupplierId)))
							{
								if (!label.Equals(string.Empty))
								{
									label += StringTable.LocalText487();
								}
								label += sameSupplier.CreditorCode;
							}
							Guid creditorId = holding.CreditorId;
							CreditorRow link = links.FirstOrDefault(row => row.SessionId == creditorId);
							// The link's Label, or its Status when Label is empty, is used only
							// when no creditor code produced text.
							if (link != null && label.Equals(string.Empty))
							{
								label = Conversions.ToString(Interaction.IIf(link.Label.Length > 0, link.Label, link.Status));
							}
							Track track = new Track(label);
							CreditorRegistryDataSet supplierData = new CreditorRegistryDataSet();
							// Supplier lots are loaded with DateTime.MaxValue, so the paid amount
							// includes payments dated after the report date.
							LedgerRepository.FillByGuidAndDateAlt(supplierId, DateTime.MaxValue, supplierData, null);
							List<CreditorRow2> supplierLots = supplierData.Creditors2.ToList();
							decimal paid = supplierLots.Sum(row => row.Amount);
							foreach (CreditorRow2 lot in supplierLots)
							{
								track.Timestamps.Add(lot.ModifiedDate);
							}
							if (!holding.IsColumn41Null())
							{
								track.Mode = holding.Rank;
							}
							// Fee2 and the paid sum are both scaled by the divider, which keeps
							// tracks in the same units as the band totals.
							track.Update(Convert.ToDouble(decimal.Divide(holding.Fee2, new decimal(divider))), Convert.ToDouble(decimal.Divide(paid, new decimal(divider))));
							list.Add(track);
						}
					}
					else
					{
						label += holding.CreditorCode;
						Guid creditorId = holding.CreditorId;
						CreditorRow link = links.FirstOrDefault(row => row.SessionId == creditorId);
						if (link != null)
						{
							// Unlike the supplier branch, a matching link always overrides the
							// creditor code.
							label = Conversions.ToString(Interaction.IIf(link.Label.Length > 0, link.Label, link.Status));
						}
						string nickname = string.Empty;
						CreditorRow namedLink = links.FirstOrDefault(row => row.Id == creditorId);
						if (namedLink != null && !namedLink.IsColumn14Null())
						{
							nickname = namedLink.Nickname;
						}
						Track track = new Track(label, nickname);
						// Paid counts only this holding's lots that have Cold set, taken from the
						// list loaded by CollectRows or the per-holding reload above.
						List<CreditorRow2> holdingLots = lots.Where(row => row.AltId == profileId && !row.IsColdNull()).ToList();
						decimal paid = holdingLots.Sum(row => row.Amount);
						foreach (CreditorRow2 lot in holdingLots)
						{
							track.Timestamps.Add(lot.ModifiedDate);
						}
						if (!holding.IsColumn41Null())
						{
							track.Mode = holding.Rank;
						}
						track.Update(Convert.ToDouble(decimal.Divide(holding.Fee2, new decimal(divider))), Convert.ToDouble(decimal.Divide(paid, new decimal(divider))));
						list.Add(track);
					}
				}
			}
			return list;
		}

		private static void CollectRows(Assignment assignment, byte code, byte subCode, DateTime date, List<CreditorRegistryRow> holdings, List<CreditorRegistryRow> allHoldings, List<CreditorRow> links, List<CreditorRow2> lots)
		{
			byte holdingCode = 0;
			// Sub-code 4 always queries holdings with code 2. Sub-code 0 passes 0, and other
			// sub-codes go through MapStatusToCode.
			if (subCode == 4)
			{
				holdingCode = 2;
			}
			else if (subCode > 0)
			{
				holdingCode = AmountQueries.MapStatusToCode((long)code, (long)subCode);
			}
			IEnumerable<CreditorRegistryRow> collection = LoadHoldings(assignment, code, holdingCode, date, null);
			holdings.AddRange(ExcludeLinks(collection));
			// Unfiltered and uncapped by date, so BuildDetailRows can find parents that the dated,
			// filtered list leaves out.
			allHoldings.AddRange(LoadHoldings(assignment, code, holdingCode, DateTime.MaxValue, null));
			// Links are loaded with the caller's original sub-code, not the mapped holdingCode.
			IList<CreditorRow> collection2 = LoadSortedLinks(assignment, code, subCode, date);
			links.AddRange(ExcludeLinks(collection2));
			List<CreditorRow2> collection3 = LoadLots(assignment, code, holdingCode, false, date, false, null);
			lots.AddRange(ExcludeLinks(collection3));
		}

		public static IList<CreditorRow> LoadSortedLinks(Assignment assignment, byte code, byte subCode, DateTime date)
		{
			List<CreditorRow> list = new List<CreditorRow>();
			CreditorRegistryDataSet dataSet = new CreditorRegistryDataSet();
			DataSetLoader.FillByStatus(assignment.RecordId, code, (int)subCode, date, dataSet, true);
			DataView defaultView = dataSet.Creditors.DefaultView;
			// Rows are read back in this sort order, so the returned list keeps the sorted order.
			defaultView.Sort = StringTable.LinkSortOrder();
			foreach (DataRowView item in defaultView)
			{
				list.Add((CreditorRow)item.Row);
			}
			foreach (CreditorRow current in list)
			{
				if (!current.IsValue17Null())
				{
					Guid parentId = current.ParentId;
					// A row that has Value17 set but whose ParentId is missing from this result
					// has Value8 cleared on its DataRow.
					if (!list.Exists(row => row.Id == parentId))
					{
						current.SetValue8Null();
					}
				}
			}
			return list;
		}

		public static IList<CreditorRegistryRow> LoadHoldings(Assignment assignment, byte code, byte subCode, DateTime date, IDbTransaction transaction = null)
		{
			List<CreditorRegistryRow> list = new List<CreditorRegistryRow>();
			CreditorRegistryDataSet dataSet = new CreditorRegistryDataSet();
			// Each call fills a new data set, so the returned rows are new row objects that can be
			// changed without touching other callers' rows.
			AmountQueries.LoadByKind(assignment.RecordId, code, (int)subCode, date, dataSet, true, false, transaction);
			DataView defaultView = dataSet.Registry.DefaultView;
			defaultView.Sort = StringTable.HoldingSortOrder();
			foreach (DataRowView item in defaultView)
			{
				list.Add((CreditorRegistryRow)item.Row);
			}
			foreach (CreditorRegistryRow current in list)
			{
				if (!current.IsColumn38Null())
				{
					Guid agentId = current.AgentId;
					// When a row's AgentId points at a row outside this result, its Grade is set
					// to null.
					if (!list.Exists(row => row.Identifier == agentId))
					{
						current.SetGradeNull();
					}
				}
			}
			return list;
		}

		public static List<CreditorRow2> LoadLots(Assignment assignment, byte code, byte subCode, bool withLabels, DateTime date, bool computeTotals = true, IDbTransaction transaction = null)
		{
			List<CreditorRow2> list = new List<CreditorRow2>();
			// All holdings are loaded without a date cap, so TryFillLotDate can see plan rows that
			// start after the date. Only holdings started by the date are then kept.
			List<CreditorRegistryRow> source = LoadHoldings(assignment, code, subCode, DateTime.MaxValue, transaction).ToList();
			IEnumerable<CreditorRegistryRow> source2 = from row in source
				where DateTime.Compare(row.StartDate2, date) <= 0
				select row;
			IEnumerable<CreditorRegistryRow> enumerable = ExcludeLinks(source2);
			CreditorRegistryDataSet dataSet = new CreditorRegistryDataSet();
			// All ledger rows for the record are loaded once into this set, and each holding's
			// lots are picked from it below.
			LedgerRepository.FillInTransaction(assignment.RecordId, dataSet, transaction);
			if (enumerable.Count() > 0)
			{
				// Looked up only when at least one holding remains, and reused for every label
				// built below.
				bool hasDefaultDebtor = DebtorRepository.HasDefaultDebtor(assignment.OwnerId, transaction);
				foreach (CreditorRegistryRow holding in enumerable)
				{
					Guid profileId = holding.ProfileId;
					// An empty per-holding set, used only as the owner when TryFillLotDate has to
					// create a new lot row.
					CreditorRegistryDataSet lotData = new CreditorRegistryDataSet();
					List<CreditorRow2> list2 = (from row in dataSet.Creditors2
						where row.AltId == profileId && DateTime.Compare(row.ModifiedDate, date) <= 0 && DateTime.Compare(row.CreatedDate, date) <= 0
						select row).ToList();
					string text = string.Empty;
					if (computeTotals && withLabels)
					{
						// Labels cost an extra query per holding, so they are built only when both
						// computeTotals and withLabels are true.
						text = BuildLabel(holding.ReferenceId3, hasDefaultDebtor, !holding.IsColumn45Null());
					}
					int num = 0;
					foreach (CreditorRow2 current in list2)
					{
						CreditorRow2 item = current;
						if (!item.IsColFNull())
						{
							Guid ownerId = item.OwnerId;
							// A lot whose owner is not among this holding's lots has ColD cleared.
							if (!list2.Exists(row => row.RegistryId == ownerId))
							{
								item.SetColDNull();
							}
						}
						item.LinkId = holding.ContactId;
						if (!holding.IsColumn08Null())
						{
							item.Sequence = holding.Sequence;
						}
						item.Rank = holding.Amount;
						if (!string.IsNullOrEmpty(text))
						{
							item.Note = text;
						}
						// Only root lots, whose ParentId equals their own RegistryId, receive an
						// allocation share.
						if (computeTotals && item.ParentId == item.RegistryId)
						{
							SalesReport report = new SalesReport(assignment);
							item.Total = report.GetAllocationShare(item, code, AmountQueries.MapCodeToLevel((long)code, (long)subCode));
						}
						// Only the last lot of each holding has its due date and title filled from
						// the holding's plan row.
						if (num == list2.Count - 1)
						{
							TryFillLotDate(ref item, lotData, date, holding.ProfileId, source);
						}
						list.Add(item);
						num++;
					}
					// Re-reads this holding's lots from the accumulated list, so the balance uses
					// the rows already updated above.
					list2 = (from row in list
						where row.AltId == profileId
						select row).ToList();
					IEnumerable<CreditorRegistryRow> source3 = from row in source2
						where row.ProfileId == profileId
						select row;
					List<CreditorRow2> list3 = ExcludeLinks(list2).OrderBy(row => row.CreatedDate).ToList();
					if (list3.Count > 0)
					{
						foreach (CreditorRow2 item2 in list3)
						{
							// Balances are set oldest first by CreatedDate. The last argument is
							// true only for codes 11 to 15.
							item2.Balance = SalesReport.CalculateRemainingAmountForAccount(list2, source3, item2.CreatedDate, item2.ModifiedDate, item2.RegistryId, code >= 11 && code <= 15);
						}
					}

					// A holding with no lots by the date gets one synthesized lot, added only if
					// its plan row is active at the date.
					if (num <= 0)
					{
						CreditorRow2 created = null;
						if (TryFillLotDate(ref created, lotData, date, holding.ProfileId, source))
						{
							// The synthesized lot has an empty RegistryId, and both its dates are
							// set to the plan row's creation date.
							created.RegistryId = Guid.Empty;
							created.AltId = holding.ProfileId;
							created.CreatedDate = created.DueDate;
							created.ModifiedDate = created.DueDate;
							created.LinkId = holding.ContactId;
							if (!holding.IsColumn08Null())
							{
								created.Sequence = holding.Sequence;
							}
							created.Rank = holding.Amount;
							if (!string.IsNullOrEmpty(text))
							{
								created.Note = text;
							}
							list.Add(created);
						}
					}
				}
			}
			// Numbering runs across the whole list after every holding is processed, so lots from
			// different holdings share one sequence.
			AssignSequenceNumbers(list);
			return list;
		}

		public static List<CreditorAccountRow> LoadTransfers(Assignment assignment, DateTime date, byte code)
		{
			// Transfers are read only from holdings with sub-code 4 at the given date.
			IEnumerable<CreditorRegistryRow> source = LoadHoldings(assignment, code, 4, date, null);
			IEnumerable<CreditorRegistryRow> source2 = ExcludeLinks(source);
			List<CreditorAccountRow> list = new List<CreditorAccountRow>();
			foreach (CreditorRegistryRow current in source2)
			{
				Guid profileId = current.ProfileId;
				CreditorRegistryDataSet dataSet = new CreditorRegistryDataSet();
				DataGateway.FillByIdAlternate(profileId, dataSet, null);
				foreach (CreditorAccountRow item in dataSet.Accounts)
				{
					if (DateTime.Compare(item.Date, date) <= 0)
					{
						list.Add(item);
					}
				}
				// Picks this profile's accounts from the accumulated list, including any added by
				// earlier holdings with the same ProfileId.
				List<CreditorAccountRow> list2 = (from row in list
					where row.RefKey == profileId
					select row).ToList();
				foreach (CreditorAccountRow item2 in list2)
				{
					if (!item2.IsColumn7Null())
					{
						Guid branchId = item2.BranchId;
						// An account whose BranchId is not among this profile's keys has Column3
						// cleared before the rate of return is applied.
						if (!list2.Exists(row => row.Key == branchId))
						{
							item2.SetColumn3Null();
						}
					}
					SalesReport.ApplyRateOfReturn(item2, profileId, source);
				}
			}
			// The final order comes from EventOrderComparer, not from the order in which holdings
			// were visited.
			return list.OrderBy(row => row, new EventOrderComparer()).ToList();
		}

		public static IEnumerable<CreditorRegistryRow> ExcludeLinks(IEnumerable<CreditorRegistryRow> holdings)
		{
			// The id lists are built at call time, but the query returned below is deferred and
			// runs again on every enumeration.
			List<Guid> identifiers = (from row in holdings
				select row.Identifier).ToList();
			List<Guid> classIds = (from row in holdings
				where !row.IsColumn47Null()
				select row.ClassId).ToList();
			return from row in holdings
				where (row.IsColumn38Null() || !identifiers.Contains(row.AgentId)) && (!row.IsVerified || (!row.IsColumn45Null() && !classIds.Contains(row.SupplierId)))
				select row;
		}

		public static List<CreditorRow2> ExcludeLinks(IEnumerable<CreditorRow2> lots)
		{
			List<Guid> identifiers = (from row in lots
				select row.RegistryId).ToList();
			// Drops a lot whose OwnerId matches the RegistryId of another lot in the input. The
			// result is a list, so it is evaluated at once.
			return (from row in lots
				where row.IsColFNull() || !identifiers.Contains(row.OwnerId)
				select row).ToList();
		}

		public static IList<CreditorRow> ExcludeLinks(IEnumerable<CreditorRow> links)
		{
			List<Guid> identifiers = (from row in links
				select row.Id).ToList();
			return (from row in links
				where row.IsValue17Null() || !identifiers.Contains(row.ParentId)
				select row).ToList();
		}

		public static string BuildLabel(Guid id, bool hasDefaultDebtor, bool fullLoad = false)
		{
			CreditorRegistryDataSet dataSet = new CreditorRegistryDataSet();
			if (fullLoad)
			{
				// LoadRecord returns its own data set, which replaces the empty one created above.
				dataSet = AmountQueries.LoadRecord(id, null);
			}
			else
			{
				AmountQueries.FillLogged(id, dataSet, null, null);
			}
			string result;
			if (dataSet.Registry.RowCount > 0)
			{
				CreditorRegistryRow first = dataSet.Registry[0];
				string text = string.Empty;
				// One prefix, sequence and suffix fragment per registry row, concatenated in table
				// order.
				text = string.Concat(dataSet.Registry.Select(row => StringTable.LabelPrefix() + row.Sequence.ToString() + StringTable.LabelSuffix()).ToArray());
				// Only the first row's StatusCode picks the ending. Codes 10, 3 (with a default
				// debtor) and 50 show only the priority, and other codes show the status code, a
				// separator and the priority.
				if (first.StatusCode == 10)
				{
					result = text + StringTable.LabelPrefixType10() + Conversions.ToString(first.Priority) + StringTable.LabelClose();
				}
				else if (first.StatusCode == 3 && hasDefaultDebtor)
				{
					result = text + StringTable.LabelPrefixType3() + Conversions.ToString(first.Priority) + StringTable.LabelClose();
				}
				else if (first.StatusCode == 50)
				{
					result = text + StringTable.LabelPrefix() + Conversions.ToString(first.Priority) + StringTable.LabelClose();
				}
				else
				{
					result = text + StringTable.LabelPrefix() + Conversions.ToString(first.StatusCode) + StringTable.LabelTypeSeparator() + Conversions.ToString(first.Priority) + StringTable.LabelClose();
				}
			}
			else
			{
				result = string.Empty;
			}
			return result;
		}

		public static bool TryFillLotDate(ref CreditorRow2 lot, CreditorRegistryDataSet dataSet, DateTime date, Guid holdingId, List<CreditorRegistryRow> holdings)
		{
			CreditorRegistryRow aNewPlanLine = holdings.FirstOrDefault(row => row.Identifier == holdingId);
			// True only when the plan row for holdingId exists, has an ordinal and was created on
			// or before the date.
			bool flag = aNewPlanLine != null && !aNewPlanLine.IsOrdinalNull() && DateTime.Compare(aNewPlanLine.Created, date) <= 0;
			if (flag)
			{
				// A null lot is created through CreateEntry on the given set. On a false result,
				// the lot reference is left unchanged.
				if (lot == null)
				{
					lot = LedgerRepository.CreateEntry(dataSet);
				}
				lot.DueDate = aNewPlanLine.Created;
				lot.Title = aNewPlanLine.Notes;
			}
			return flag;
		}

		public static void AssignSequenceNumbers(IEnumerable<CreditorRow2> lots)
		{
			// Unnumbered lots are taken oldest first, so an earlier lot is numbered before a later
			// one.
			foreach (CreditorRow2 item in from row in lots
				where row.IsColBNull()
				orderby row.CreatedDate
				select row)
			{
				DateTime iCreatedUpToDate = item.CreatedDate;
				// The numbered lots are re-read on every pass, so the list reflects the rows as
				// they stand at that point.
				List<CreditorRow2> saved = (from row in lots
					where !row.IsColBNull()
					orderby row.Number
					select row).ToList();
				// In Number order, finds the last numbered lot created on or before this lot. If
				// none exists, the lot gets number 1.
				CreditorRow2 previous = saved.LastOrDefault(aSavedService => DateTime.Compare(aSavedService.CreatedDate, iCreatedUpToDate) <= 0);
				if (previous == null)
				{
					item.Number = 1L;
				}
				else
				{
					long previousNumber = previous.Number;
					CreditorRow2 next = saved.FirstOrDefault(aSavedService => DateTime.Compare(aSavedService.CreatedDate, iCreatedUpToDate) > 0);
					if (next == null)
					{
						// For example, with numbered lots 1 (created at time T1) and 2 (created at
						// T3), a lot created at T2 has previous 1 and next 2. Since 1 is less than
						// 2, it gets 2.
						item.Number = previousNumber + 1;
					}
					else if (previousNumber >= next.Number)
					{
						// If the previous number is not below the next numbered lot's number, the
						// lot reuses the previous number.
						item.Number = previousNumber;
					}
					else
					{
						item.Number = previousNumber + 1;
					}
				}
			}
		}

		protected internal IList<CreditorRegistryRow> GetHoldingsList(byte code, byte subCode, DateTime date)
		{
			return ExcludeLinks(this.GetHoldingsForCode(code, subCode, date)).ToList();
		}

		private IList<CreditorRegistryRow> GetHoldingsForCode(byte code, byte subCode, DateTime date)
		{
			// The sub-code is mapped before the cache lookup, so callers passing different
			// sub-codes that map to the same code share a cache entry.
			return this.GetCachedHoldings(code, AmountQueries.MapStatusToCode((long)code, (long)subCode), date);
		}

		protected internal IList<CreditorRegistryRow> GetActiveHoldings(byte code, byte subCode, DateTime date, bool active)
		{
			IList<CreditorRegistryRow> obj = this.GetHoldingsForCode(code, subCode, date);
			List<CreditorRegistryRow> list = new List<CreditorRegistryRow>();
			foreach (CreditorRegistryRow item in obj)
			{
				Guid profileId = item.ProfileId;
				// Holdings with no matching plan row are left out in both modes.
				CreditorRegistryRow obj2 = this.plannedRows.FirstOrDefault(row => row.Identifier == profileId);
				if (obj2 != null)
				{
					bool flag = obj2.IsOrdinalNull() || DateTime.Compare(obj2.Created, date) > 0;
					// With active true, keeps holdings whose plan row has an ordinal and was
					// created by the date. With active false, keeps the rest.
					if ((active && !flag) || (!active && flag))
					{
						list.Add(item);
					}
				}
			}
			return list;
		}

		protected internal IList<CreditorRegistryRow> GetHoldingsSnapshot(byte code, byte subCode, DateTime date)
		{
			return ExcludeLinks(this.GetActiveHoldings(code, subCode, date, false)).ToList();
		}

		protected internal List<CreditorRow> GetMatchedLinks(byte code, byte subCode, DateTime date, bool includeAll)
		{
			try
			{
				IList<CreditorRow> obj = ExcludeLinks(this.GetCachedLinks(code, subCode, date));
				// includeAll uses every cached holding. Otherwise only holdings not yet active are
				// used.
				IList<CreditorRegistryRow> source = (includeAll ? this.GetHoldingsForCode(code, subCode, date) : this.GetActiveHoldings(code, subCode, date, false));
				List<CreditorRow> list = new List<CreditorRow>();
				foreach (CreditorRow current in obj)
				{
					Guid sessionId = current.SessionId;
					// A link is kept only if at least one holding refers to it through CreditorId.
					if (source.Where(row => row.CreditorId == sessionId).Count() > 0)
					{
						// A top-level holding (Identifier equals ProfileId) with a Rank other than
						// 1 keeps the link without any balance check.
						if (!source.Any(row => row.CreditorId == sessionId && row.Identifier == row.ProfileId && row.Rank != 1))
						{
							// Otherwise the link is kept only if some Rank 1 holding has a
							// positive balance. That balance is taken at the current time, not at
							// the report date.
							if (source.Where(row => row.CreditorId == sessionId && row.Rank == 1 && decimal.Compare(LedgerRepository.GetBalance(row.Identifier, DateTime.Now, row.ProfileId, true), decimal.Zero) > 0).Count() <= 0)
							{
								continue;
							}
						}
						list.Add(current);
					}
				}
				return list;
			}
			catch (Exception ex)
			{
				// Any failure here is rethrown as DataAccessException, with the original exception
				// kept as the inner exception.
				throw new DataAccessException(StringTable.LoadLinksError(), ex);
			}
		}

		private string BuildCacheKey(string key, byte code, byte subCode, DateTime date)
		{
			// ToShortDateString follows the current culture, so the key text depends on the
			// thread's culture.
			return string.Format(StringTable.CacheKeyFormat(), key, code, subCode, date.ToShortDateString());
		}

		public static double ComputeTotal(ProcedureStage stage, IEnumerable<CreditorRegistryRow> holdings, IEnumerable<CreditorRow2> lots, IEnumerable<Guid> contactIds = null)
		{
			holdings = ExcludeLinks(holdings);
			if (contactIds != null)
			{
				holdings = holdings.Where(row => contactIds.Contains(row.ContactId));
			}
			// Profiles with any lot that has Colj set are removed from the holdings entirely.
			IEnumerable<Guid> openLotParents = from row in lots
				where !row.IsColjNull()
				select row.AltId;
			holdings = holdings.Where(row => !openLotParents.Contains(row.ProfileId));
			IEnumerable<Guid> profileIds = holdings.Select(row => row.ProfileId);
			// Lots are then limited to the remaining profiles. All these sequences are deferred
			// and evaluated by the Sum calls below.
			lots = ExcludeLinks(lots).Where(row => profileIds.Contains(row.AltId));
			double result;
			if (stage == ProcedureStage.Stage0)
			{
				// In stage 0 the result is fees minus payments. For example, holdings with Fee2 of
				// 100 and 50 and lots of 30 give 120.
				result = Convert.ToDouble(decimal.Subtract(holdings.Sum(row => row.Fee2), lots.Sum(row => row.Amount)));
			}
			else
			{
				// Later stages ignore the lots and sum Balance2 over holdings that are not
				// approved.
				result = Convert.ToDouble(holdings.Where(row => !row.IsApproved).Sum(row => row.Balance2));
			}
			return result;
		}
	}
}
