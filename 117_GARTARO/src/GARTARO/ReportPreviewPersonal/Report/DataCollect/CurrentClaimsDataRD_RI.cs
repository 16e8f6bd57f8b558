/*
 * Builds the current creditors' claims section of a report. Claims, payments and a map of
 * transaction flags are loaded for one managed procedure. Records whose transaction is mapped to
 * false are dropped, and each claim gets its own payments sorted by date. Settings may then merge
 * manager-reward claims and same-creditor claims. The result has one table for each queue from 11
 * to 14 plus a totals table, with amounts divided by 1 or 1000 and formatted as text.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text.RegularExpressions;

using OBVEVO.Common;
using OBVEVO.Data;

using GARTARO.DBHelpers;
using GARTARO.ReportPreviewPersonal.Models;
using GARTARO.ReportPreviewPersonal.Report.Models;

using App.Claims;
using App.Payments;
using App.Summaries;

namespace GARTARO.ReportPreviewPersonal.Report.DataCollect
{
	public class CurrentClaimsDataRD_RI
	{
		public static СведенияОТекущихТребованияхКредиторов Collect(ManagerProcedureDS.ManagerProcedureRow manProcRow, bool isThousand, DateTime dateReport)
		{
			// Получить идентификатор объекта должник
			DBCommon.ProcedureForPhysical(manProcRow.procedure_id);

			// Множитель для определения единицы в которой выводить операции
			int divides = 1;
			// With isThousand, amounts are divided by 1000 and shown with three decimals; for
			// example, 1500 becomes 1.500 instead of 1500.00. The decimal separator follows the
			// current culture, because string.Format gets no provider.
			string format = "{0:0.00}";
			if (isThousand)
			{
				divides = 1000;
				format = "{0:0.000}";
			}

			Guid manProcId = manProcRow.manproc_id;

			// This overload loads through the shared DB.g_Connection; the other overload opens and
			// disposes a connection of its own.
			CurrentClaimLoader dal = new CurrentClaimLoader(DB.g_Connection);

			// Текущие требования
			List<ClaimRecord> crdClaims = dal.LoadCurrentClaims(manProcId, dateReport);

			// Исполнительные документы
			List<PaymentRecord> payments = dal.LoadCurrentClaimPayments(manProcId, dateReport);

			// Отменённые операции погашения
			Dictionary<Guid, bool> dictOperationCancel = dal.LoadTransactionConfirmations(manProcId);

			// Убрать из результатов исполнительные документы с отменёнными операциями
			RemoveCanceledOperations(payments, dictOperationCancel);

			// Убрать из результатов требования и операции с отменёнными операциями
			RemoveCanceledOperations(crdClaims, dictOperationCancel);

			// Payments must be attached before grouping, since both grouping methods build merged
			// claims by concatenating the Histories of their members.
			ClaimsMatch(crdClaims, payments);

			// Reward grouping runs before creditor grouping, so a merged reward claim can then be
			// merged again with claims that share its creditor, queue and exact Commitment.
			if (OBVEVO.Common.Settings.Instance.AGroupAward)
			{
				crdClaims = GroupReward(crdClaims);
			}


			if (OBVEVO.Common.Settings.Instance.AGroupCreditorCurClaim)
			{
				crdClaims = GroupByCurCreditor(crdClaims);
			}

			List<ТекущиеТребованияОчередь> clmsQueues = new List<ТекущиеТребованияОчередь>();
			clmsQueues.Add(CreateQueueCurrentClaim(crdClaims, 11, format, divides));
			clmsQueues.Add(CreateQueueCurrentClaim(crdClaims, 12, format, divides));
			clmsQueues.Add(CreateQueueCurrentClaim(crdClaims, 13, format, divides));
			clmsQueues.Add(CreateQueueCurrentClaim(crdClaims, 14, format, divides));
			// The fifth table totals every claim in the list, including claims whose queue is not
			// 11 to 14.
			clmsQueues.Add(CreateQueueCurrentClaim(crdClaims, format, divides));

			return new СведенияОТекущихТребованияхКредиторов()
			{
				Текущие_требования_очереди = clmsQueues.ToArray()
			};
		}

		/// <summary>
		/// Takes the procedure id and the thousands flag from the buffer, but otherwise runs the
		/// same steps as the overload above.
		/// </summary>
		public static СведенияОТекущихТребованияхКредиторов Collect(ManagerReportPreviewDataBuffer dataBuffer, DateTime dateReport)
		{
			int divides = 1;
			string format = "{0:0.00}";
			if (dataBuffer.IsThousand)
			{
				divides = 1000;
				format = "{0:0.000}";
			}

			List<ClaimRecord> crdClaims;
			List<PaymentRecord> payments;
			Dictionary<Guid, bool> dictOperationCancel;
			List<ТекущиеТребованияОчередь> clmsQueues;

			// The connection is disposed right after the three loads; everything after it works on
			// the in-memory lists.
			using (IDbConnection conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
			{
				CurrentClaimLoader dal = new CurrentClaimLoader(conn);

				// Текущие требования
				crdClaims = dal.LoadCurrentClaims(dataBuffer.ManProcId, dateReport);

				// Исполнительные документы
				payments = dal.LoadCurrentClaimPayments(dataBuffer.ManProcId, dateReport);

				// Отменённые операции погашения
				dictOperationCancel = dal.LoadTransactionConfirmations(dataBuffer.ManProcId);
			}

			// Убрать из результатов исполнительные документы с отменёнными операциями
			RemoveCanceledOperations(payments, dictOperationCancel);

			// Убрать из результатов требования и операции с отменёнными операциями
			RemoveCanceledOperations(crdClaims, dictOperationCancel);

			ClaimsMatch(crdClaims, payments);

			if (OBVEVO.Common.Settings.Instance.AGroupAward)
			{
				crdClaims = GroupReward(crdClaims);
			}


			if (OBVEVO.Common.Settings.Instance.AGroupCreditorCurClaim)
			{
				crdClaims = GroupByCurCreditor(crdClaims);
			}

			clmsQueues = new List<ТекущиеТребованияОчередь>
			{
				CreateQueueCurrentClaim(crdClaims, 11, format, divides),
				CreateQueueCurrentClaim(crdClaims, 12, format, divides),
				CreateQueueCurrentClaim(crdClaims, 13, format, divides),
				CreateQueueCurrentClaim(crdClaims, 14, format, divides),
				CreateQueueCurrentClaim(crdClaims, format, divides),
			};

			return new СведенияОТекущихТребованияхКредиторов()
			{
				Текущие_требования_очереди = clmsQueues.ToArray()
			};
		}

		/// <summary>
		/// Удалить отменённые операции погашения
		/// </summary>
		/// <param name="payments"></param>
		/// <param name="dictOperationCancel"></param>
		private static void RemoveCanceledOperations(List<PaymentRecord> payments, Dictionary<Guid, bool> dictOperationCancel)
		{
			// Walks backwards so that RemoveAt does not shift elements that have not been visited
			// yet. A payment is removed only when its OutcomeId is present in the map with the
			// value false; a null id or a missing key keeps it.
			for (int i = payments.Count - 1; i >= 0; i--)
			{
				Guid? outcomeId = payments[i].OutcomeId;
				if (outcomeId != null && dictOperationCancel.ContainsKey((Guid)outcomeId))
				{
					if (!dictOperationCancel[(Guid)outcomeId])
						payments.RemoveAt(i);
				}
			}
		}

		/// <summary>
		/// Same rule as for payments, keyed by TransactionId: only a claim whose id is mapped to
		/// false is removed.
		/// </summary>
		private static void RemoveCanceledOperations(List<ClaimRecord> clms, Dictionary<Guid, bool> dictOperationCancel)
		{
			Guid tmpGuid;
			for (int i = clms.Count - 1; i >= 0; i--)
			{
				if (clms[i].TransactionId != null)
				{
					tmpGuid = (Guid)clms[i].TransactionId;
					if (dictOperationCancel.ContainsKey(tmpGuid))
					{
						if (!dictOperationCancel[tmpGuid])
							clms.RemoveAt(i);
					}
				}
			}
		}

		private static void ClaimsMatch(List<ClaimRecord> clms, List<PaymentRecord> lstHistories)
		{
			foreach (var clm in clms)
			{
				// Each claim gets a new list of payments with an equal ClaimId, ordered by
				// DatePaid. Payments matching no claim do not reach the report, and claims sharing
				// a ClaimId each receive the same payments.
				clm.Histories = lstHistories.Where(o => o.ClaimId == clm.ClaimId).OrderBy(o => o.DatePaid).ToList();
			}
		}

		private static List<ClaimRecord> GroupReward(List<ClaimRecord> lsAuctionAttendee)
		{
			List<ClaimRecord> lstResult = new List<ClaimRecord>();
			HashSet<ClaimRecord> hashToRemove = new HashSet<ClaimRecord>();
			// The patterns are unanchored and case-insensitive, so the phrase may appear anywhere
			// in Commitment; each alternation accepts either the го or the му ending.
			string temporaryPattern = @"вознаграждение\sвременно(го|му)\sуправляюще(го|му).*";
			string bankruptcyPattern = @"вознаграждение\sконкурсно(го|му)\sуправляюще(го|му).*";
			string financialPattern = @"вознаграждение\sфинансово(го|му)\sуправляюще(го|му).*";

			foreach (ClaimRecord clm in lsAuctionAttendee)
			{
				if (!hashToRemove.Contains(clm))
				{
					List<ClaimRecord> lsClmsToUnion = null;
					// Only queue 11 claims with a non-empty Commitment are merge candidates. The
					// patterns are tried in a fixed order, financial, then bankruptcy, then
					// temporary, and the first match picks the group.
					if ((clm.Queue == 11) && !string.IsNullOrEmpty(clm.Commitment))
					{
						if (Regex.IsMatch(clm.Commitment, financialPattern, RegexOptions.IgnoreCase))
						{
							lsClmsToUnion = lsAuctionAttendee.Where(
								o => !string.IsNullOrEmpty(o.Commitment)
								&& o.Queue == clm.Queue
								&& o.CreditorName == clm.CreditorName
								&& o.CreditorInn == clm.CreditorInn
								&& Regex.IsMatch(o.Commitment, financialPattern, RegexOptions.IgnoreCase)
							).ToList();
						}
						else if (Regex.IsMatch(clm.Commitment, bankruptcyPattern, RegexOptions.IgnoreCase))
						{
							lsClmsToUnion = lsAuctionAttendee.Where(
								o => !string.IsNullOrEmpty(o.Commitment)
								&& o.Queue == clm.Queue
								&& o.CreditorName == clm.CreditorName
								&& o.CreditorInn == clm.CreditorInn
								&& Regex.IsMatch(o.Commitment, bankruptcyPattern, RegexOptions.IgnoreCase)
							).ToList();
						}
						else if (Regex.IsMatch(clm.Commitment, temporaryPattern, RegexOptions.IgnoreCase))
						{
							lsClmsToUnion = lsAuctionAttendee.Where(
									o => !string.IsNullOrEmpty(o.Commitment)
									&& o.Queue == clm.Queue
									&& o.CreditorName == clm.CreditorName
									&& o.CreditorInn == clm.CreditorInn
									&& Regex.IsMatch(o.Commitment, temporaryPattern, RegexOptions.IgnoreCase)
								).ToList();
						}
					}

					// A group of one, or a claim matching no pattern, is passed through unchanged.
					// Adding each claim to hashToRemove ensures that later group members are
					// skipped instead of being emitted a second time.
					if (lsClmsToUnion != null && lsClmsToUnion.Count() > 1)
					{
						// The basis text is kept only when every merged claim shares it; otherwise
						// it is left empty.
						string basis = lsClmsToUnion.All(o => o.Claim == clm.Claim) ? clm.Claim : string.Empty;
						// For example, claims of 10000 and 15000 merge into one claim of 25000
						// that carries the later of the two ClaimDates.
						ClaimRecord united = new ClaimRecord()
						{
							CreditorName = clm.CreditorName,
							CreditorInn = clm.CreditorInn,
							Queue = clm.Queue,
							Commitment = clm.Commitment,
							Claim = basis,
							ClaimSum = lsClmsToUnion.Sum(o => o.ClaimSum),
							ClaimDate = lsClmsToUnion.Max(o => o.ClaimDate)
						};
						foreach (var claimToUnite in lsClmsToUnion)
							united.Histories.AddRange(claimToUnite.Histories);
						// Histories are re-sorted because concatenating them claim by claim leaves
						// them ordered only within each claim.
						united.Histories = united.Histories.OrderBy(o => o.DatePaid).ToList();
						lstResult.Add(united);
						foreach (var mergedClaim in lsClmsToUnion)
							hashToRemove.Add(mergedClaim);
					}
					else
					{
						lstResult.Add(clm);
						hashToRemove.Add(clm);
					}
				}
			}
			// Input order is lost here; a merged claim is placed by its latest ClaimDate.
			return lstResult.OrderBy(o => o.ClaimDate).ToList();
		}


		/// <summary>
		/// Объеденить требования по одному кредитору
		/// </summary>
		/// <param name="lsAuctionAttendee"></param>
		/// <returns></returns>
		private static List<ClaimRecord> GroupByCurCreditor(List<ClaimRecord> lsAuctionAttendee)
		{
			List<ClaimRecord> lstResult = new List<ClaimRecord>();
			HashSet<ClaimRecord> hashToRemove = new HashSet<ClaimRecord>();
			foreach (ClaimRecord clm in lsAuctionAttendee)
			{
				if (!hashToRemove.Contains(clm))
				{
					List<ClaimRecord> lsClmsToUnion = lsAuctionAttendee.Where(
							o => o.Queue == clm.Queue
							&& o.CreditorName == clm.CreditorName
							&& o.CreditorInn == clm.CreditorInn
							&& o.Commitment == clm.Commitment
						).ToList();

					if (lsClmsToUnion.Count() > 1)
					{
						string basis = lsClmsToUnion.All(o => o.Claim == clm.Claim) ? clm.Claim : string.Empty;
						ClaimRecord united = new ClaimRecord()
						{
							CreditorName = clm.CreditorName,
							CreditorInn = clm.CreditorInn,
							Queue = clm.Queue,
							Commitment = clm.Commitment,
							Claim = basis,
							ClaimSum = lsClmsToUnion.Sum(o => o.ClaimSum),
							ClaimDate = lsClmsToUnion.Max(o => o.ClaimDate)
						};
						foreach (var claimToUnite in lsClmsToUnion)
							united.Histories.AddRange(claimToUnite.Histories);
						united.Histories = united.Histories.OrderBy(o => o.DatePaid).ToList();
						lstResult.Add(united);
						foreach (var mergedClaim in lsClmsToUnion)
							hashToRemove.Add(mergedClaim);
					}
					else
					{
						lstResult.Add(clm);
						hashToRemove.Add(clm);
					}
				}
			}
			return lstResult.OrderBy(o => o.ClaimDate).ToList();
		}

		/// <summary>
		/// Создать строку текущего требования
		/// </summary>
		/// <param name="clm"></param>
		/// <param name="format"></param>
		/// <param name="divides"></param>
		/// <returns></returns>
		private static ТекущееТребование CreateCurClaim(ClaimRecord clm, string format, int divides)
		{
			ТекущееТребование currentClaim = new ТекущееТребование();

			List<PaymentRecord> lsHistories = GroupSameDayPayments(clm.Histories);
			currentClaim.Дата_Погашения = string.Join("\r\n", lsHistories.Select(o => o.DatePaid.ToString("dd.MM.yyyy")));
			currentClaim.ИНН_Кредитора = clm.CreditorInn;
			currentClaim.Назначение = clm.Commitment;
			currentClaim.Наименование_кредитора = clm.CreditorName;
			// The remainder uses the ungrouped Histories; same-day grouping changes only how
			// payments are shown, not their total. For example, a claim of 1000 with payments of
			// 300 and 200 on the same day shows one line of 500 and a remainder of 500.
			decimal restClaim = clm.ClaimSum - clm.Histories.Sum(o => o.SumPaid);
			currentClaim.Непогашенный_остаток = string.Format(format, restClaim / divides);
			currentClaim.Основание_возникновения = clm.Claim;
			currentClaim.Погашено = string.Join("\r\n", lsHistories.Select(o => string.Format(format, o.SumPaid / divides)));
			currentClaim.Сумма = string.Format(format, clm.ClaimSum / divides);
			return currentClaim;
		}

		private static List<PaymentRecord> GroupSameDayPayments(List<PaymentRecord> lsHistory)
		{
			List<PaymentRecord> lstResult = new List<PaymentRecord>();
			// Groups by calendar date, ignoring time of day, so two payments on one day at
			// different times collapse into one line.
			var clusters = lsHistory.GroupBy(o => o.DatePaid.Date, o => o);
			foreach (var cluster in clusters)
			{
				if (cluster.Count() == 1)
					lstResult.Add(cluster.First());
				else if (cluster.Count() > 1)
				{
					// The combined record carries only the summed SumPaid and the first payment's
					// DatePaid; none of its other fields are set here.
					PaymentRecord clst = new PaymentRecord
					{
						SumPaid = cluster.Sum(o => o.SumPaid),
						DatePaid = cluster.First().DatePaid
					};
					lstResult.Add(clst);
				}
			}
			// Sorting keeps the displayed lines in date order whatever order GroupBy yields.
			return lstResult.OrderBy(o => o.DatePaid).ToList();
		}

		/// <summary>
		/// Builds the table for one queue from the claims whose Queue equals codeQueue. Rows are
		/// numbered from 1 within that queue, and the three totals are summed before being divided
		/// and formatted.
		/// </summary>
		private static ТекущиеТребованияОчередь CreateQueueCurrentClaim(List<ClaimRecord> lsClmsQueue, int codeQueue, string format, int divides)
		{
			ТекущиеТребованияОчередь clmsQueue = new ТекущиеТребованияОчередь();
			clmsQueue.Список_требований = new List<ТекущееТребование>();
			clmsQueue.Номер_очереди = codeQueue;
			decimal sumClms = 0;
			decimal sumFulPay = 0;
			int numRow = 0;
			foreach (var clm in lsClmsQueue.Where(o => o.Queue == codeQueue))
			{
				sumClms += clm.ClaimSum;
				sumFulPay += clm.Histories.Sum(o => o.SumPaid);
				ТекущееТребование clm1 = CreateCurClaim(clm, format, divides);
				clm1.Номер_требования = (++numRow).ToString();
				clmsQueue.Список_требований.Add(clm1);
			}
			// With claims of 1000 and 2000 and payments of 500, the remainder is 2500; with
			// isThousand it is shown as 2.500.
			decimal sumRest = sumClms - sumFulPay;
			clmsQueue.Сумма_требований = string.Format(format, sumClms / divides);
			clmsQueue.Сумма_погашений = string.Format(format, sumFulPay / divides);
			clmsQueue.Сумма_остатка = string.Format(format, sumRest / divides);
			return clmsQueue;
		}

		/// <summary>
		/// Создание табличной части текущих требований
		/// </summary>
		/// <param name="lsClmsQueue"></param>
		/// <returns></returns>
		private static ТекущиеТребованияОчередь CreateQueueCurrentClaim(List<ClaimRecord> lsClmsQueue, string format, int divides)
		{
			ТекущиеТребованияОчередь clmsQueue = new ТекущиеТребованияОчередь();
			clmsQueue.Список_требований = new List<ТекущееТребование>();
			clmsQueue.Номер_очереди = 0;
			decimal sumClms = 0;
			decimal sumFulPay = 0;
			foreach (var clm in lsClmsQueue)
			{
				sumClms += clm.ClaimSum;
				sumFulPay += clm.Histories.Sum(o => o.SumPaid);
			}
			decimal sumRest = sumClms - sumFulPay;
			clmsQueue.Сумма_требований = string.Format(format, sumClms / divides);
			clmsQueue.Сумма_погашений = string.Format(format, sumFulPay / divides);
			clmsQueue.Сумма_остатка = string.Format(format, sumRest / divides);

			return clmsQueue;
		}
	}
}
