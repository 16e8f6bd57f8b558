/*
 * Builds the workers part of a report for one procedure. Each of the debtor's worker rows goes
 * into a working list, a dismissed list or neither. The choice compares the row's fired flag and
 * order date with a period taken from the procedure row and cut at the report date. The debtor's
 * worker-notification date is added as a formatted string only when it falls on or before the
 * report date, or whenever no report date is given. BuildWorkers loads workers and the debtor
 * through the BO classes, while BuildWorkersFromBuffer repeats the same steps over rows already
 * held in a preview buffer.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GARTARO.ReportPreviewPersonal.Models;
using GARTARO.ReportPreviewPersonal.Report.Models;
using OBVEVO.Data.BO;
using static OBVEVO.Data.ManagerProcedureDS;

namespace App.Claims
{
    class WorkerListBuilder
    {
        /// <summary>
        /// Passing no reportDate leaves the period end uncut and lets any stored notification date
        /// through.
        /// </summary>
        public static Работники BuildWorkers(ManagerProcedureRow procedure, DateTime? reportDate = null)
        {
            var working = new List<Работник>();
            var dismissed = new List<Работник>();

            DateTime periodStart;
            if (procedure.Isproc_start_resoluteNull()) periodStart = procedure.procedure_start;
            else periodStart = procedure.proc_start_resolute;

            DateTime periodEnd;
            if (procedure.Isprocedure_continueNull()) periodEnd = procedure.procedure_finish;
            else periodEnd = procedure.procedure_continue;

            // Cutting the end at the report date keeps later dismissals out of the dismissed list.
            // For example, when the procedure runs past the report date, an order dated one day
            // after the report date fails the range check below, falls to the working branch and
            // has its order date cleared.
            if (reportDate != null && periodEnd > reportDate.Value) periodEnd = reportDate.Value;

            // Workers are fetched fresh for the debtor on every call, and iteration runs over a
            // list built from the loaded table.
            foreach (var row in WorkerBO.GetByDeptorId(procedure.deptor_id).Worker.ToList())
            {
                // Missing name parts become empty strings; Trim strips only leading and trailing
                // spaces, so a missing first name leaves two spaces between the last and middle
                // names.
                var fullName = $"{(row.IslastnameNull() ? "" : row.lastname)} {(row.IsfirstnameNull() ? "" : row.firstname)} {(row.IsmiddlenameNull() ? "" : row.middlename)}".Trim();
                // The order date is formatted with the current culture's long date pattern ("D"),
                // or left null when absent.
                var worker = new Работник
                {
                    ФИО = fullName,
                    Должность = row.position,
                    Дата_приказа_об_увольнении = row.Isorder_dateNull() == false ? row.order_date.ToString("D") : null
                };

                // Работники. Раздел: вынесен резолютивной частью судебного акта (если установлена), в противном случае датой введения процедуры.
                // Уволенные. Раздел: увольнение произошло в пределах срока работы временного управляющего
                if (row.fired && !row.Isorder_dateNull() && row.order_date >= periodStart && row.order_date <= periodEnd)
                {
                    // Dismissed requires the fired flag, an order date, and that date lying inside
                    // the period with both ends inclusive.
                    dismissed.Add(worker);
                }
                else if (!(row.fired && row.fired) || (!row.Isorder_dateNull() && !(row.order_date < periodStart)))
                {
                    // Работники. Раздел (на дату, когда составляется отчет). Чтобы не использовать историю изменений карточки работника записи об увольнении очищаются в случае, 
                    // если поле дата приказа задана, но позже проверяемого интервала.
                    worker.Дата_приказа_об_увольнении = null;
                    // Reached by any worker not flagged fired, and by a fired worker whose order
                    // date is after the period end; a fired worker with no order date, or with an
                    // order date before the period start, is added to neither list.
                    working.Add(worker);
                }
            }

            // FirstOrDefault yields null when no debtor row exists; the checks below then leave
            // the notification date empty.
            var debtor = DataExchangeDeptorBO.GetById(procedure.deptor_id).Deptor.FirstOrDefault();
            var notificationDate = string.Empty;
            // With a report date, the notification date is kept only when it is set and not later
            // than that date; without a report date it is taken whenever present.
            if (reportDate == null || (debtor != null && reportDate != null && debtor.Isdate_dismissal_workersNull() == false && debtor.date_dismissal_workers <= reportDate.Value))
            {
                notificationDate = debtor == null || debtor.Isdate_dismissal_workersNull() ? string.Empty : debtor.date_dismissal_workers.ToString("D");
            }


            return new Работники
            {
                Дата_уведомления = notificationDate,
                Работающие = working.ToArray(),
                Уволенные = dismissed.ToArray()
            };
        }

        /// <summary>
        /// Same classification as BuildWorkers, but the procedure row, worker rows and debtor row
        /// come from the buffer instead of queries, so the buffer must already hold
        /// ManagerProcedureRow and WorkerDS.
        /// </summary>
        public static Работники BuildWorkersFromBuffer(ManagerReportPreviewDataBuffer buffer, DateTime? reportDate = null)
        {
            var working = new List<Работник>();
            var dismissed = new List<Работник>();
            DateTime periodStart;
            if (buffer.ManagerProcedureRow.Isproc_start_resoluteNull()) periodStart = buffer.ManagerProcedureRow.procedure_start;
            else periodStart = buffer.ManagerProcedureRow.proc_start_resolute;

            DateTime periodEnd;
            if (buffer.ManagerProcedureRow.Isprocedure_continueNull()) periodEnd = buffer.ManagerProcedureRow.procedure_finish;
            else periodEnd = buffer.ManagerProcedureRow.procedure_continue;

            if (reportDate != null && periodEnd > reportDate.Value) periodEnd = reportDate.Value;

            foreach (var row in buffer.WorkerDS.Worker)
            {
                var fullName = $"{(row.IslastnameNull() ? "" : row.lastname)} {(row.IsfirstnameNull() ? "" : row.firstname)} {(row.IsmiddlenameNull() ? "" : row.middlename)}".Trim();
                var worker = new Работник
                {
                    ФИО = fullName,
                    Должность = row.position,
                    Дата_приказа_об_увольнении = row.Isorder_dateNull() == false ? row.order_date.ToString("D") : null
                };

                // Работники. Раздел: вынесен резолютивной частью судебного акта (если установлена), в противном случае датой введения процедуры.
                // Уволенные. Раздел: увольнение произошло в пределах срока работы временного управляющего
                if (row.fired && !row.Isorder_dateNull() && row.order_date >= periodStart && row.order_date <= periodEnd)
                {
                    dismissed.Add(worker);
                }
                else if (!(row.fired && row.fired) || (!row.Isorder_dateNull() && !(row.order_date < periodStart)))
                {
                    // Работники. Раздел (на дату, когда составляется отчет). Чтобы не использовать историю изменений карточки работника записи об увольнении очищаются в случае, 
                    // если поле дата приказа задана, но позже проверяемого интервала.
                    worker.Дата_приказа_об_увольнении = null;
                    working.Add(worker);
                }
            }

            var notificationDate = string.Empty;
            // A null DebtorRow yields an empty notification date in every case.
            if (reportDate == null || (buffer.DebtorRow != null && reportDate != null && buffer.DebtorRow.Isdate_dismissal_workersNull() == false && buffer.DebtorRow.date_dismissal_workers <= reportDate.Value))
            {
                notificationDate = buffer.DebtorRow == null || buffer.DebtorRow.Isdate_dismissal_workersNull() ? string.Empty : buffer.DebtorRow.date_dismissal_workers.ToString("D");
            }


            return new Работники
            {
                Дата_уведомления = notificationDate,
                Работающие = working.ToArray(),
                Уволенные = dismissed.ToArray()
            };
        }
    }
}
