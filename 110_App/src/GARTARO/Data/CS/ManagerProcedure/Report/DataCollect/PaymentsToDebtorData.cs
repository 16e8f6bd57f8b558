/*
 * Turns the closing transactions of a procedure into report payment entries, each holding the
 * absolute fee and the transaction's short date, sorted by date. Errors are logged, not thrown: a
 * failing row is skipped, and a failure while loading or iterating returns whatever was collected
 * so far.
 */
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using AppointmentSync;
using DataSync;
using System;
using System.Collections.Generic;
using System.Linq;
using log4net;

namespace GARTARO.Data.CS.ManagerProcedure.Report.DataCollect
{
    internal class PaymentsToDebtorData
    {
        private static readonly ILog _log = LogManager.GetLogger(typeof(PaymentsToDebtorData));

        public static ВыплатаДолжнику[] Collect(Guid manProcId, DateTime? dateReport = null)
        {
            var list = new List<ВыплатаДолжнику>();
            try
            {
                var entityList = AccountRepository2.LoadClosingRows(manProcId);
                if (entityList.Transactions.r == 0)
                    return list.ToArray();

                var date = DateTime.Now;
                if (dateReport.HasValue)
                {
                    date = dateReport.Value;
                }
                foreach (var e in entityList.Transactions
                    .Where(x => x.aG() || (!x.aG() && x.I <= date))
                    .OrderBy(t => t.I))
                {
                    try
                    {
                        var itemPayment = new ВыплатаДолжнику
                        {
                            Размер = Math.Abs(e.Fee).ToString(),
                            Дата = e.I.ToShortDateString(),
                        };
                        list.Add(itemPayment);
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
