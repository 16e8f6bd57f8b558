/*
 * Builds the rows of a creditor-claims register report for one managed procedure as of a given
 * date. Claims, their payment histories and account transactions are loaded from the database,
 * then passed through AttachHistories, MergeClaimGroups, SortByNumberLine, BuildGroups and
 * BuildRows in that order. Each step relies on the one before it: later steps read the histories
 * attached first and the sums set there. Claim objects are changed in place along the way.
 * Histories lists are shared by all claims with the same ClaimGroupId, and adding to one claim's
 * list adds to every member's.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using App.Claims;
using App.Reports.Income;
using App.Summaries;

namespace App.Exchange
{
	internal class ClaimHistoryEntry
	{
		/// <summary>
		/// Uses the shared global connection and works out whether the procedure is a debt
		/// restructuring from its procedure type, so both loaders get the same flag.
		/// </summary>
		public static GARTARO.ReportPreviewPersonal.Report.Models.СведенияОРеестреТребованийКредиторов BuildReportFromProcedure(OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow procedure, bool isThousand, DateTime date)
		{
			CreditorClaimLoader loader = new CreditorClaimLoader(OBVEVO.Data.DB.g_Connection);
			bool isRd = OBVEVO.Data.DBCommon.GetProcedureType(procedure.procedure_id, null) == OBVEVO.Data.DBCommon.ManagerProcedureType.DebtRestructuring;
			List<ClaimExchange> list = loader.LoadCreditorClaims(procedure.manproc_id, date, isRd);
			List<PaymentHistory> list2 = loader.LoadCreditorPayments(procedure.manproc_id, date, isRd);
			List<TransactionRecord> list3 = AccountTransactionLoader.LoadAccountTransactions(OBVEVO.Data.DB.g_Connection, procedure.manproc_id);
			list = AttachHistories(list, list2, list3);
			list = MergeClaimGroups(list);
			list = SortByNumberLine(list);
			List<ClaimSummary> list4 = BuildGroups(list);
			return new GARTARO.ReportPreviewPersonal.Report.Models.СведенияОРеестреТребованийКредиторов
			{
				Список_требований_кредиторов = BuildRows(list4, isThousand)
			};
		}

		/// <summary>
		/// Same pipeline as BuildReportFromProcedure, but the restructuring flag, id and thousands
		/// flag come from the buffer. The connection is opened here and disposed once the three
		/// loads finish, before any processing.
		/// </summary>
		public static GARTARO.ReportPreviewPersonal.Report.Models.СведенияОРеестреТребованийКредиторов BuildReportFromBuffer(GARTARO.ReportPreviewPersonal.Models.ManagerReportPreviewDataBuffer buffer, DateTime date)
		{
			List<ClaimExchange> list;
			List<PaymentHistory> list2;
			List<TransactionRecord> list3;
			List<ClaimSummary> list4;
			using (System.Data.IDbConnection dbConnectionByConnectionManager = GARTARO.DBHelpers.DbConnectionUtils.GetAndOpenConnectionByConfig())
			{
				CreditorClaimLoader loader = new CreditorClaimLoader(dbConnectionByConnectionManager);
				list = loader.LoadCreditorClaims(buffer.ManProcId, date, buffer.IsRD);
				list2 = loader.LoadCreditorPayments(buffer.ManProcId, date, buffer.IsRD);
				list3 = AccountTransactionLoader.LoadAccountTransactions(dbConnectionByConnectionManager, buffer.ManProcId);
			}
			list = AttachHistories(list, list2, list3);
			list = MergeClaimGroups(list);
			list = SortByNumberLine(list);
			list4 = BuildGroups(list);
			return new GARTARO.ReportPreviewPersonal.Report.Models.СведенияОРеестреТребованийКредиторов
			{
				Список_требований_кредиторов = BuildRows(list4, buffer.IsThousand)
			};
		}

		/// <summary>
		/// Attaches to each claim the histories with its ClaimId whose outcome counts as settled. A
		/// history is kept if it has no OutcomeId or no matching transaction. It is also kept for
		/// type 2 with a confirmed outcome, or for type 3 with a confirmed outcome when the amount
		/// is negative or a confirmed income when the amount is positive. Any other history is
		/// dropped.
		/// </summary>
		private static List<ClaimExchange> AttachHistories(List<ClaimExchange> claims, List<PaymentHistory> histories, List<TransactionRecord> transactions)
		{
			// Maps a ClaimGroupId to the Histories list of that group's first claim, so every
			// later member adds to that one list and ends up pointing at it.
			Dictionary<Guid, List<PaymentHistory>> dictionary = new Dictionary<Guid, List<PaymentHistory>>();
			List<ClaimExchange> list = new List<ClaimExchange>();
			foreach (ClaimExchange claim in claims)
			{
				if (claim.ClaimGroupId.HasValue)
				{
					if (dictionary.ContainsKey(claim.ClaimGroupId.Value))
					{
						List<PaymentHistory> list2 = dictionary[claim.ClaimGroupId.Value];
						foreach (PaymentHistory history in histories.Where(h => h.ClaimId == claim.ClaimId))
						{
							if (!history.OutcomeId.HasValue)
							{
								list2.Add(history);
								continue;
							}
							TransactionRecord transaction = transactions.FirstOrDefault(t => t.Id == history.OutcomeId.Value);
							if (transaction == null)
							{
								list2.Add(history);
							}
							else if (transaction.TransactionType == 2 && transaction.IsConfirmedOutcome)
							{
								list2.Add(history);
							}
							else if (transaction.TransactionType == 3 && ((transaction.Amount < decimal.Zero && transaction.IsConfirmedOutcome) || (transaction.Amount > decimal.Zero && transaction.IsConfirmedIncome)))
							{
								list2.Add(history);
							}
						}
						// Replaces the claim's own list with the group's shared list, so
						// MergeClaimGroups later sees every member's histories through the first
						// claim.
						claim.Histories = list2;
					}
					else
					{
						foreach (PaymentHistory history in histories.Where(h => h.ClaimId == claim.ClaimId))
						{
							if (!history.OutcomeId.HasValue)
							{
								claim.Histories.Add(history);
								continue;
							}
							TransactionRecord transaction = transactions.FirstOrDefault(t => t.Id == history.OutcomeId.Value);
							if (transaction == null)
							{
								claim.Histories.Add(history);
							}
							else if (transaction.TransactionType == 2 && transaction.IsConfirmedOutcome)
							{
								claim.Histories.Add(history);
							}
							else if (transaction.TransactionType == 3 && ((transaction.Amount < decimal.Zero && transaction.IsConfirmedOutcome) || (transaction.Amount > decimal.Zero && transaction.IsConfirmedIncome)))
							{
								claim.Histories.Add(history);
							}
						}
						dictionary.Add(claim.ClaimGroupId.Value, claim.Histories);
					}
				}
				else
				{
					foreach (PaymentHistory history in histories.Where(h => h.ClaimId == claim.ClaimId))
					{
						if (!history.OutcomeId.HasValue)
						{
							claim.Histories.Add(history);
							continue;
						}
						TransactionRecord transaction = transactions.FirstOrDefault(t => t.Id == history.OutcomeId.Value);
						if (transaction == null)
						{
							claim.Histories.Add(history);
						}
						else if (transaction.TransactionType == 2 && transaction.IsConfirmedOutcome)
						{
							claim.Histories.Add(history);
						}
						else if (transaction.TransactionType == 3 && ((transaction.Amount < decimal.Zero && transaction.IsConfirmedOutcome) || (transaction.Amount > decimal.Zero && transaction.IsConfirmedIncome)))
						{
							claim.Histories.Add(history);
						}
					}
				}
				// When Status has no value the claim is kept, and the short-circuit leaves its
				// ClaimSum untouched. When Status is set, ClaimSum is overwritten with the sum of
				// SumPaid over its histories, and the claim is kept only if that sum is above
				// zero. For example, payments of 300 and 200 give ClaimSum 500 and the claim is
				// kept; with no histories the sum is 0 and the claim is dropped. For grouped
				// claims the sum covers the shared list, including earlier members' payments.
				if (!claim.Status.HasValue || !((claim.ClaimSum = claim.Histories.Sum(h => h.SumPaid)) <= decimal.Zero))
				{
					list.Add(claim);
				}
			}
			return list;
		}

		/// <summary>
		/// Collapses each ClaimGroupId into one claim placed where the group's first member stood;
		/// claims with no group pass through unchanged.
		/// </summary>
		private static List<ClaimExchange> MergeClaimGroups(List<ClaimExchange> claims)
		{
			List<ClaimExchange> list = new List<ClaimExchange>();
			HashSet<Guid> hashSet = new HashSet<Guid>();
			foreach (ClaimExchange claim in claims)
			{
				if (claim.ClaimGroupId.HasValue)
				{
					if (!hashSet.Contains(claim.ClaimGroupId.Value))
					{
						// Searches the whole input, not only the claims left to visit, so members
						// found anywhere in the list join the merged claim.
						List<ClaimExchange> list2 = claims.Where((ClaimExchange other) => other.ClaimGroupId.HasValue && other.ClaimGroupId.Value == claim.ClaimGroupId.Value).ToList();
						// Queue, Part, ClaimSum, dates, NumberLine and the shared Histories come
						// from the first member only; other members add just their INN and name.
						ClaimExchange merged = new ClaimExchange
						{
							CreditorInn = string.Empty,
							CreditorName = string.Empty,
							Queue = claim.Queue,
							Part = claim.Part,
							ClaimSum = claim.ClaimSum,
							ClaimDate = claim.ClaimDate,
							Histories = claim.Histories,
							NumberLine = claim.NumberLine,
							ClaimGroupId = claim.ClaimGroupId
						};
						foreach (ClaimExchange item in list2)
						{
							// Joins with ", " only once text is present. INNs "A" and "B" give "A,
							// B", but an empty first INN adds no leading separator.
							if (!string.IsNullOrEmpty(merged.CreditorInn))
							{
								merged.CreditorInn += ", ";
							}
							merged.CreditorInn += item.CreditorInn;
							if (!string.IsNullOrEmpty(merged.CreditorName))
							{
								merged.CreditorName += ", ";
							}
							merged.CreditorName += item.CreditorName;
						}
						list.Add(merged);
						hashSet.Add(claim.ClaimGroupId.Value);
					}
				}
				else
				{
					list.Add(claim);
				}
			}
			return list;
		}

		/// <summary>
		/// A missing NumberLine sorts as 0, ahead of any positive number. OrderBy is stable, so
		/// ties keep the order of the previous step.
		/// </summary>
		private static List<ClaimExchange> SortByNumberLine(IEnumerable<ClaimExchange> claims)
		{
			return claims.OrderBy((ClaimExchange h) => (!h.NumberLine.HasValue) ? 0 : h.NumberLine.Value).ToList();
		}

		/// <summary>
		/// Fixes twelve buckets in print order: queues 1 and 2, queue 3 parts 1–4, queues 41 and
		/// 42, and queue 43 parts 1–4. A claim whose Queue and Part match none of them appears in
		/// no group and so in no row or total.
		/// </summary>
		private static List<ClaimSummary> BuildGroups(List<ClaimExchange> claims)
		{
			List<ClaimSummary> list = new List<ClaimSummary>();
			list.Add(new ClaimSummary
			{
				Queue = 1,
				Part = 1
			});
			list.Add(new ClaimSummary
			{
				Queue = 2,
				Part = 1
			});
			list.Add(new ClaimSummary
			{
				Queue = 3,
				Part = 1
			});
			list.Add(new ClaimSummary
			{
				Queue = 3,
				Part = 2
			});
			list.Add(new ClaimSummary
			{
				Queue = 3,
				Part = 3
			});
			list.Add(new ClaimSummary
			{
				Queue = 3,
				Part = 4
			});
			list.Add(new ClaimSummary
			{
				Queue = 41,
				Part = 1
			});
			list.Add(new ClaimSummary
			{
				Queue = 42,
				Part = 1
			});
			list.Add(new ClaimSummary
			{
				Queue = 43,
				Part = 1
			});
			list.Add(new ClaimSummary
			{
				Queue = 43,
				Part = 2
			});
			list.Add(new ClaimSummary
			{
				Queue = 43,
				Part = 3
			});
			list.Add(new ClaimSummary
			{
				Queue = 43,
				Part = 4
			});
			foreach (ClaimSummary group in list)
			{
				IEnumerable<ClaimExchange> enumerable = claims.Where((ClaimExchange h) => h.Queue == group.Queue && h.Part == group.Part);
				// MergeByContact returns a materialized list, so the sums below do not re-run the
				// filter or the merge.
				enumerable = MergeByContact(enumerable);
				group.Claims = enumerable.ToList();
				group.TotalClaimSum = enumerable.Sum((ClaimExchange h) => h.ClaimSum);
				group.TotalPaidSum = enumerable.Sum((ClaimExchange h) => h.Histories.Sum((PaymentHistory h2) => h2.SumPaid));
				// When the total claim sum is zero, TotalPaidPercent is not assigned, which avoids
				// dividing by zero.
				if (group.TotalClaimSum != decimal.Zero)
				{
					group.TotalPaidPercent = group.TotalPaidSum / group.TotalClaimSum * new decimal(100);
				}
			}
			return list;
		}

		/// <summary>
		/// Within one bucket, folds ungrouped claims from the same ContactId into the first such
		/// claim. That claim is changed in place: ClaimSum 100 plus 50 becomes 150, and the others'
		/// histories are appended to its list. Grouped claims are passed through one by one.
		/// </summary>
		private static IEnumerable<ClaimExchange> MergeByContact(IEnumerable<ClaimExchange> claims)
		{
			List<ClaimExchange> list = new List<ClaimExchange>();
			HashSet<Guid> hashSet = new HashSet<Guid>();
			foreach (ClaimExchange claim in claims)
			{
				if (claim.ClaimGroupId.HasValue)
				{
					list.Add(claim);
				}
				else if (!hashSet.Contains(claim.ContactId))
				{
					IEnumerable<ClaimExchange> enumerable = from other in claims
						where other.ClaimId != claim.ClaimId && !other.ClaimGroupId.HasValue && other.ContactId == claim.ContactId
						select other;
					ClaimExchange merged = claim;
					foreach (ClaimExchange item in enumerable)
					{
						merged.ClaimSum += item.ClaimSum;
						merged.Histories.AddRange(item.Histories);
					}
					list.Add(merged);
					hashSet.Add(claim.ContactId);
				}
			}
			return list;
		}

		/// <summary>
		/// With isThousand, amounts are divided by 1000 and shown to three places, so 1234567.89
		/// prints as "1234.568". Without it they are shown to two places. Percentages are never
		/// scaled. Numbers are formatted with the current culture.
		/// </summary>
		private static GARTARO.ReportPreviewPersonal.Report.Models.ТребованиеКредитора[] BuildRows(List<ClaimSummary> groups, bool isThousand)
		{
			int divisor = 1;
			string moneyFormat = "{0:0.00}";
			if (isThousand)
			{
				divisor = 1000;
				moneyFormat = "{0:0.000}";
			}
			List<GARTARO.ReportPreviewPersonal.Report.Models.ТребованиеКредитора> list = new List<GARTARO.ReportPreviewPersonal.Report.Models.ТребованиеКредитора>();
			// For queues 1 to 3, each group gets its own heading row, followed by its claim rows
			// numbered from 1 within that group.
			foreach (ClaimSummary item in groups.Where((ClaimSummary h) => h.Queue <= 3))
			{
				string printQueue = GetPrintQueue(item);
				list.Add(BuildGroupRow(item, moneyFormat, divisor, printQueue));
				int num2 = 0;
				foreach (ClaimExchange item2 in item.Claims)
				{
					GARTARO.ReportPreviewPersonal.Report.Models.ТребованиеКредитора row = BuildClaimRow(item2, moneyFormat, divisor);
					GARTARO.ReportPreviewPersonal.Report.Models.ТребованиеКредитора numberedRow = row;
					int num3 = num2 + 1;
					num2 = num3;
					numberedRow.Номер = num3.ToString();
					list.Add(row);
				}
			}
			// Groups with queues above 3 share a single total row instead of per-group headings.
			// Their claim rows are numbered in one run across all those groups.
			IEnumerable<ClaimSummary> enumerable = groups.Where((ClaimSummary h) => h.Queue > 3);
			list.Add(BuildTotalRow(enumerable, moneyFormat, divisor, "Требования за реестром"));
			int num4 = 0;
			foreach (ClaimSummary item3 in enumerable)
			{
				foreach (ClaimExchange item4 in item3.Claims)
				{
					GARTARO.ReportPreviewPersonal.Report.Models.ТребованиеКредитора row2 = BuildClaimRow(item4, moneyFormat, divisor);
					GARTARO.ReportPreviewPersonal.Report.Models.ТребованиеКредитора numberedRow2 = row2;
					int num3 = num4 + 1;
					num4 = num3;
					numberedRow2.Номер = num3.ToString();
					list.Add(row2);
				}
			}
			// The final row totals every group, both inside and above queue 3.
			list.Add(BuildTotalRow(groups, moneyFormat, divisor, "Итого:"));
			return list.ToArray();
		}

		/// <summary>
		/// Builds one creditor row. The percentage is paid divided by ClaimSum, so 250 paid of 1000
		/// gives "25.00", and a zero ClaimSum gives "0.00". Payment dates are sorted ascending and
		/// joined with spaces as dd.MM.yyyy.
		/// </summary>
		private static GARTARO.ReportPreviewPersonal.Report.Models.ТребованиеКредитора BuildClaimRow(ClaimExchange claim, string moneyFormat, int koeffForString)
		{
			GARTARO.ReportPreviewPersonal.Report.Models.ТребованиеКредитора требованиеКредитора = new GARTARO.ReportPreviewPersonal.Report.Models.ТребованиеКредитора();
			decimal num = claim.Histories.Sum((PaymentHistory h) => h.SumPaid);
			if (claim.ClaimSum != decimal.Zero)
			{
				требованиеКредитора.Процент_погашения = $"{num / claim.ClaimSum * new decimal(100):F2}";
			}
			else
			{
				требованиеКредитора.Процент_погашения = $"{0:F2}";
			}
			требованиеКредитора.Погашено = string.Format(moneyFormat, num / (decimal)koeffForString);
			требованиеКредитора.Сумма = string.Format(moneyFormat, claim.ClaimSum / (decimal)koeffForString);
			// True marks a creditor row. Heading and total rows set this to false and use "0" as
			// their number.
			требованиеКредитора.Признак_кредитора = true;
			требованиеКредитора.Дата_погашения = string.Join(" ", from x in claim.Histories
				select x.DatePaid into x
				orderby x
				select x.ToString("dd.MM.yyyy"));
			требованиеКредитора.Наименование = claim.CreditorName;
			требованиеКредитора.ИНН_Кредитора = claim.CreditorInn;
			return требованиеКредитора;
		}

		/// <summary>
		/// Copies the totals computed in BuildGroups. itemName is the label from GetPrintQueue.
		/// </summary>
		private static GARTARO.ReportPreviewPersonal.Report.Models.ТребованиеКредитора BuildGroupRow(ClaimSummary claimGroup, string moneyFormat, int koeffForString, string itemName)
		{
			return new GARTARO.ReportPreviewPersonal.Report.Models.ТребованиеКредитора
			{
				Процент_погашения = $"{claimGroup.TotalPaidPercent:F2}",
				Погашено = string.Format(moneyFormat, claimGroup.TotalPaidSum / (decimal)koeffForString),
				Сумма = string.Format(moneyFormat, claimGroup.TotalClaimSum / (decimal)koeffForString),
				Признак_кредитора = false,
				Дата_погашения = string.Empty,
				Номер = 0.ToString(),
				Наименование = itemName
			};
		}

		/// <summary>
		/// Recomputes the percentage from the summed amounts rather than averaging the group
		/// percentages. Groups at 50 paid of 100 and 0 paid of 300 give 50/400 = "12.50", not 25.
		/// </summary>
		private static GARTARO.ReportPreviewPersonal.Report.Models.ТребованиеКредитора BuildTotalRow(IEnumerable<ClaimSummary> claimGroup, string moneyFormat, int koeffForString, string itemName)
		{
			decimal num = claimGroup.Sum((ClaimSummary h) => h.TotalPaidSum);
			decimal num2 = claimGroup.Sum((ClaimSummary h) => h.TotalClaimSum);
			GARTARO.ReportPreviewPersonal.Report.Models.ТребованиеКредитора требованиеКредитора = new GARTARO.ReportPreviewPersonal.Report.Models.ТребованиеКредитора();
			if (num2 != decimal.Zero)
			{
				требованиеКредитора.Процент_погашения = $"{num / num2 * new decimal(100):F2}";
			}
			else
			{
				требованиеКредитора.Процент_погашения = $"{0:F2}";
			}
			требованиеКредитора.Погашено = string.Format(moneyFormat, num / (decimal)koeffForString);
			требованиеКредитора.Сумма = string.Format(moneyFormat, num2 / (decimal)koeffForString);
			требованиеКредитора.Признак_кредитора = false;
			требованиеКредитора.Дата_погашения = string.Empty;
			требованиеКредитора.Номер = 0.ToString();
			требованиеКредитора.Наименование = itemName;
			return требованиеКредитора;
		}

		/// <summary>
		/// Gives the heading label for each of the six queue 1–3 buckets defined in BuildGroups.
		/// Any other Queue/Part returns an empty string.
		/// </summary>
		private static string GetPrintQueue(ClaimSummary claimGroup)
		{
			if (claimGroup.Queue == 1)
			{
				return "Первая очередь всего, в том числе:";
			}
			if (claimGroup.Queue == 2)
			{
				return "Вторая очередь всего, в том числе:";
			}
			if (claimGroup.Queue == 3 && claimGroup.Part == 1)
			{
				return "Третья очередь: требования, обеспеченные залогом, всего, в том числе:";
			}
			if (claimGroup.Queue == 3 && claimGroup.Part == 2)
			{
				return "Третья очередь: требования, не обеспеченные залогом, всего, в том числе:";
			}
			if (claimGroup.Queue == 3 && claimGroup.Part == 3)
			{
				return "Третья очередь: проценты";
			}
			if (claimGroup.Queue == 3 && claimGroup.Part == 4)
			{
				return "Третья очередь: штрафы, пени";
			}
			return string.Empty;
		}
	}
}
