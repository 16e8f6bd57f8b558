using System;
using System.Collections.Generic;
using System.Linq;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using OBVEVO.Data.BO;
using log4net;

namespace App.Procedures
{
    /// <summary>
    /// The payments of the living wage to the debtor (Выплаты_должнику): the procedure's living-wage
    /// outcomes up to the report date (or up to now), by date.
    /// </summary>
    internal class LivingWagePayouts
    {
        private static readonly ILog _log = LogManager.GetLogger(typeof(LivingWagePayouts));

        /// <summary>
        /// Any failure is logged and the payments gathered so far are returned, so this method never throws.
        /// </summary>
        public static ВыплатаДолжнику[] BuildPayouts(Guid manProcId, DateTime? dateReport = null)
        {
            var list = new List<ВыплатаДолжнику>();
            try
            {
                var outcomes = AccountTransactionBO.GetOutcomeForManProcIdLivingWage(manProcId);
                if (outcomes.AccountTransaction.Count == 0)
                    return list.ToArray();

                var date = DateTime.Now;
                if (dateReport.HasValue)
                {
                    date = dateReport.Value;
                }
                foreach (var e in outcomes.AccountTransaction
                    .Where(x => x.Ispayment_dateNull() || (!x.Ispayment_dateNull() && x.payment_date <= date))
                    .OrderBy(t => t.Ispayment_dateNull() ? DateTime.MinValue : t.payment_date))
                {
                    try
                    {
                        list.Add(new ВыплатаДолжнику
                        {
                            Размер = Math.Abs(e.amount).ToString(),
                            Дата = e.payment_date.ToShortDateString(),
                        });
                    }
                    catch (Exception ex1)
                    {
                        _log.ErrorFormat("Ошибка при получении выплаты: {0}", ex1);
                    }
                }
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Ошибка при получении списка выплат: {0}", ex);
            }
            return list.ToArray();
        }
    }
}
