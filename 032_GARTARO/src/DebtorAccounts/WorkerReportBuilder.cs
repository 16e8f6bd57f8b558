/*
 * Splits a debtor's workers into working and dismissed lists for a procedure report and adds the
 * dismissal-notification date. The procedure window runs from the resolution start date, or the
 * plain start date, to the continuation date, or the plain finish date. The optional dateTime caps
 * the end of that window. Fired workers whose order date falls inside the window are listed as
 * dismissed. Workers who are not fired, or whose order date falls after the window, are listed as
 * working with that date cleared. Workers fired before the window, or fired with no order date,
 * appear in neither list.
 */
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using System;
using System.Collections.Generic;
using System.Linq;

namespace DebtorAccounts
{
    internal class WorkerReportBuilder
    {
        public static Работники BuildWorkersReport(ManagerProcedureDS.ManagerProcedureRow mpRow, 
            DateTime? dateTime = null)
        {
            var activeStaff = new List<Работник>();
            var dismissedStaff = new List<Работник>();

            var procedureStartDate = mpRow.Isproc_start_resoluteNull() ?
                        mpRow.procedure_start : mpRow.proc_start_resolute;
            var procedureFinishDate = mpRow.Isprocedure_continueNull() ?
                        mpRow.procedure_finish : mpRow.procedure_continue;

            // Capping only moves the end of the window earlier, never later.
            if (dateTime.HasValue && procedureFinishDate > dateTime.Value)
            {
                procedureFinishDate = dateTime.Value;
            }


            foreach (var workerRow in WorkerBO.GetByDeptorId(mpRow.deptor_id).Worker.ToList())
            {
                // Missing name parts leave inner spaces in place, because Trim only affects the
                // ends: a null first name gives "Ivanov  Petrovich" with two spaces.
                var name = ($"{(!workerRow.IslastnameNull() ? workerRow.lastname : "")} " +
                                       $"{(!workerRow.IsfirstnameNull() ? workerRow.firstname : "")} " +
                                       $"{(!workerRow.IsmiddlenameNull() ? workerRow.middlename : "")}").Trim();

                var worker = new Работник()
                {
                    ФИО = name,
                    Должность = workerRow.position,
                    Дата_приказа_об_увольнении = !workerRow.Isorder_dateNull() ? workerRow.order_date.ToString("D") : null
                };


                if (workerRow.fired && !workerRow.Isorder_dateNull() &&
                    workerRow.order_date >= procedureStartDate &&
                    workerRow.order_date <= procedureFinishDate)
                {
                    dismissedStaff.Add(worker);
                }
                else if (!workerRow.fired || (workerRow.fired && !workerRow.Isorder_dateNull() &&
                      workerRow.order_date >= procedureStartDate))
                {
                    worker.Дата_приказа_об_увольнении = null;
                    activeStaff.Add(worker);
                }
            }

            var deptor = DataExchangeDeptorBO.GetById(mpRow.deptor_id).Deptor.FirstOrDefault();

            string dateNotification = string.Empty;

            // With no dateTime, any stored notification date is shown. With a dateTime, the
            // notification date is shown only if it is on or before that date, and otherwise it
            // stays empty.
            if (!dateTime.HasValue ||
                (deptor != null && dateTime.HasValue &&
                    !deptor.Isdate_dismissal_workersNull() &&
                    deptor.date_dismissal_workers <= dateTime.Value))
            {
                dateNotification = deptor == null || deptor.Isdate_dismissal_workersNull()
                    ? string.Empty
                    : deptor.date_dismissal_workers.ToString("D");
            }

            return new Работники()
            {
                Дата_уведомления = dateNotification,
                Работающие = activeStaff.ToArray(),
                Уволенные = dismissedStaff.ToArray()
            };
        }
    }
}
