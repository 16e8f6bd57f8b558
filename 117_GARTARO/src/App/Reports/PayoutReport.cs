/*
 * Builds a debtor's payout list for a report, with absolute amounts and short dates ordered by
 * payment date. GetPayoutsByProcId reads outgoing transactions through AccountTransactionBO, and
 * GetPayoutsFromBuffer takes them from a ManagerReportPreviewDataBuffer. Both apply the same date
 * cut-off, ordering and conversion. Errors go to the shared logger instead of being thrown, so
 * callers get an empty or partial array.
 */
using System;
using System.Collections.Generic;
using OBVEVO.Data.AccountDSTableAdapters;
using OBVEVO.Data;
using log4net;
using GARTARO.ReportPreviewPersonal.Models;
using GARTARO.ReportPreviewPersonal.Report.Models;
using OBVEVO.Data.BO;
using System.Linq;

namespace App.Reports
{
	class PayoutReport
	{
		private static readonly ILog log = LogManager.GetLogger(typeof(PayoutReport));

		/// <summary>
		/// Получить данные все выплаты должнику
		/// </summary>
		/// <param name="idman"></param>
		/// <param name="calculationDate">Дата расчета</param>
		/// <returns></returns>
		public static ВыплатаДолжнику[] GetPayoutsByProcId(Guid idman, DateTime? calculationDate = null)
		{
			var result = new List<ВыплатаДолжнику>();
			try
			{
				// With no calculation date, the cut-off is the current moment.
				var dateFilter = DateTime.Now;
				if (calculationDate != null)
				{
					dateFilter = calculationDate.Value;
				}
				var ds = AccountTransactionBO.GetOutcomeForManProcIdLivingWage(idman);
				if (ds.AccountTransaction.Count == 0)
				{
					return result.ToArray();
				}

				// Rows without a payment date pass the filter, and dated rows pass only up to the
				// cut-off; with a cut-off of 31 March, a payout on 1 April is excluded.
				var outcomeRows = ds.AccountTransaction.Where(iage => iage.Ispayment_dateNull() || !iage.Ispayment_dateNull() && iage.payment_date <= dateFilter);
				//сортируем записи по дате выплаты
				foreach (var outcome in outcomeRows.OrderBy(outcome => outcome.Ispayment_dateNull() ? DateTime.MinValue : outcome.payment_date))
				{
					// A row that fails to convert is logged and skipped, so the other payouts
					// still reach the report.
					try
					{
						// The amount is shown as its absolute value, so -1500 becomes "1500".
						var ou = new ВыплатаДолжнику
						{
							Размер = Math.Abs(outcome.amount).ToString(),
							Дата = outcome.payment_date.ToShortDateString(),
						};
						result.Add(ou);
					}
					catch (Exception ex)
					{
						log.ErrorFormat("Ошибка при получении выплаты: {0}", ex);
					}
				}
			}
			catch (Exception ex)
			{
				// If a failure happens outside a single row, the payouts collected before it are
				// still returned.
				log.ErrorFormat("Ошибка при получении списка выплат: {0}", ex);
			}
			return result.ToArray();
		}

		/// <summary>
		/// Получить данные все выплаты должнику из модели расчета
		/// </summary>
		/// <param name="buffer"></param>
		/// <param name="calculationDate">Дата расчета</param>
		/// <returns></returns>
		public static ВыплатаДолжнику[] GetPayoutsFromBuffer(ManagerReportPreviewDataBuffer buffer, DateTime? calculationDate = null)
		{
			var result = new List<ВыплатаДолжнику>();
			try
			{
				var dateFilter = DateTime.Now;
				if (calculationDate != null)
				{
					dateFilter = calculationDate.Value;
				}
				// Same steps as GetPayoutsByProcId, but over the rows held in the buffer rather
				// than a fresh query.
				var manTransactions = buffer.GetOutcomeForManProcIdLivingWage();
				if (manTransactions.Count() == 0)
				{
					return result.ToArray();
				}

				var outcomeRows = manTransactions.Where(iage => iage.Ispayment_dateNull() || !iage.Ispayment_dateNull() && iage.payment_date <= dateFilter);
				//сортируем записи по дате выплаты
				foreach (var outcome in outcomeRows.OrderBy(outcome => outcome.Ispayment_dateNull() ? DateTime.MinValue : outcome.payment_date))
				{
					try
					{
						var ou = new ВыплатаДолжнику
						{
							Размер = Math.Abs(outcome.amount).ToString(),
							Дата = outcome.payment_date.ToShortDateString(),
						};
						result.Add(ou);
					}
					catch (Exception ex)
					{
						log.ErrorFormat("Ошибка при получении выплаты: {0}", ex);
					}
				}
			}
			catch (Exception ex)
			{
				log.ErrorFormat("Ошибка при получении списка выплат: {0}", ex);
			}
			return result.ToArray();
		}

	}
}
