/*
 * Builds the claim list of a restructuring plan for one procedure row. It asks ReportBuilder for
 * summary packages for the debtor as of now, using an Assignment configured from AppConfig flags.
 * Each package then becomes one summary claim or one claim per track. Planned and actual repayment
 * dates are always left empty.
 */
using App.Reporting;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using AmaCore;
using CreditorRegistry;
using Reporting;
using System;
using System.Collections.Generic;

namespace GARTARO.Data.CS.ManagerProcedure.Report.DataCollect
{
    class RestructPlanData
    {
        static public ПланРеструктуризации Collect(ManagerProcedureDataSet.ManagerProcedureRow manProcRow)
        {
            List<GARTARO.Data.CS.ManagerProcedure.Report.Models.Требование> listClaim = new List<GARTARO.Data.CS.ManagerProcedure.Report.Models.Требование>();
            GARTARO.Data.CS.ManagerProcedure.Report.Models.ПланРеструктуризации resultData = new GARTARO.Data.CS.ManagerProcedure.Report.Models.ПланРеструктуризации();

            DateTime calcDate = DateTime.Now;

            // Outline display and the four permission flags all come from the application
            // configuration. Changing them can change which packages BuildSummary returns.
            Assignment rpq = new Assignment(manProcRow.ManagerId, manProcRow.ProcedureKindId, manProcRow.DebtorId) { ShowOutline = AppConfig.Instance().ShowOutline };
            rpq.ApplyPermissions(AppConfig.Instance().AllowSharedAccess, AppConfig.Instance().AllowLocking, AppConfig.Instance().AllowVersioning, AppConfig.Instance().AllowRollback);
            foreach (Package vel in ReportBuilder.BuildSummary(rpq, calcDate, false, manProcRow.DebtorId, true))
            {
                // Whenever Major is 3 it is already non-zero, so the second clause adds nothing.
                // Only packages with Major 0 are skipped.
                if (vel.Major != 0 || ((vel.Major == 3) && vel.Minor != 0))
                {
                    AddClaimRestructuringInfo(listClaim, vel);
                }
            }
            resultData.Список_требований = listClaim.ToArray();
            return resultData;
        }

        private static void AddClaimRestructuringInfo(List<GARTARO.Data.CS.ManagerProcedure.Report.Models.Требование> claimList, Package queue)
        {
            //Очередь без раскрытия требований
            if (queue.Major == 50 || queue.Major == 4)
            {
                // Queues 50 and 4 are listed without per-creditor detail. Each becomes one claim
                // with part 0, no creditor name, no repayment, and the whole package total, read
                // through the Progress cast.
                var claim = new GARTARO.Data.CS.ManagerProcedure.Report.Models.Требование();
                claim.Номер_очереди = queue.Major;
                claim.Часть_очереди = 0;
                claim.Наименование_кредитора = string.Empty;
                claim.Сумма_требования = ((Progress)queue).Total;
                claim.Сумма_погашения = 0;
                claim.Плановая_дата_погашения = string.Empty;
                claim.Фактическая_дата_погашения = string.Empty;

                claimList.Add(claim);
            }
            else
            {
                foreach (Track c in queue.Tracks)
                {
                    // Tracks with Mode 1 and nothing completed are skipped.
                    if ((c.Mode != 1) || (c.Completed != 0))
                    {
                        var claim = new GARTARO.Data.CS.ManagerProcedure.Report.Models.Требование();
                        claim.Номер_очереди = queue.Major;
                        claim.Часть_очереди = queue.Minor;
                        claim.Наименование_кредитора = c.Title;
                        // A Mode 1 track reports its Completed value as both claim amount and
                        // repayment. For example, Completed 500 gives claim 500 and repaid 500.
                        // Other modes use the Progress total as the claim amount.
                        claim.Сумма_требования = (c.Mode == 1) ? c.Completed : ((Progress)c).Total;
                        claim.Сумма_погашения = c.Completed;
                        claim.Плановая_дата_погашения = string.Empty;
                        claim.Фактическая_дата_погашения = string.Empty;

                        claimList.Add(claim);
                    }
                }
            }
        }
    }
}
