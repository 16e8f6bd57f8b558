/*
 * Collects the employees section of a report for one procedure row. It first fixes a reporting
 * period from row dates with fallbacks and optionally caps its end at the report date. It then
 * sorts the debtor's employees into working and dismissed lists by dismissal date within that
 * period. Finally it adds the debtor's notification date when that date falls within the report
 * date.
 */
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using AppointmentSync;
using CreditorRegistry;
using DataSync;
using System;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.Data.CS.ManagerProcedure.Report.DataCollect
{
    class WorkerData
    {
        public static GARTARO.Data.CS.ManagerProcedure.Report.Models.Работники Collect(ManagerProcedureDataSet.ManagerProcedureRow manProcRow, DateTime? dateReport = null)
        {
            List<Работник> workers = new List<Работник>();
            List<Работник> dismissedWorkers = new List<Работник>();
            DateTime reportReadinessSinceDate;
            // The period start is DateValue13 when Column36 is set, otherwise DateValue1. The end
            // follows the same pattern with Column15, DateValue8 and DateValue2.
            if (manProcRow.IsColumn36Null())
            {
                reportReadinessSinceDate = manProcRow.DateValue1;
            }
            else
            {
                reportReadinessSinceDate = manProcRow.DateValue13;
            }
            DateTime reportReadinessUntilDate;
            if (manProcRow.IsColumn15Null())
            {
                reportReadinessUntilDate = manProcRow.DateValue2;
            }
            else
            {
                reportReadinessUntilDate = manProcRow.DateValue8;
            }

            // The cap only ever moves the end earlier. An end of 31.12 with a report date of 30.06
            // becomes 30.06, while an end of 31.03 stays as it is.
            if (dateReport != null && reportReadinessUntilDate > dateReport)
            {
                reportReadinessUntilDate = dateReport.Value;
            }

            // The null argument means no transaction is passed to the loader.
            List<global::App.Data4.ReportDataSet.EmployeeRow> employees = RecordRepository.LoadByIdOnConnection(manProcRow.DebtorId, null).Employees.ToList();

            foreach (global::App.Data4.ReportDataSet.EmployeeRow emo in employees)
            {
                // The three name parts are joined with single spaces and only the outer spaces are
                // trimmed. A missing first name therefore leaves a double space inside, as in
                // "Last  Middle".
                string fio = string.Format("{0} {1} {2}", emo.IsLastNameNull() ? "" : emo.LastName, emo.IsFirstNameNull() ? "" : emo.FirstName, emo.IsMiddleNameNull() ? "" : emo.MiddleName).Trim();
                var worker = new Работник()
                {
                    ФИО = fio,
                    Должность = emo.Position,
                    Дата_приказа_об_увольнении = emo.IsDismissalDateNull() ? null : emo.DismissalDate.ToString("D"),
                };

                // Dismissals inside the period go to the dismissed list; dismissals before it or
                // without a date are dropped; everyone else, including people dismissed after the
                // period, is listed as working with no dismissal date.
                if (emo.IsDismissed && !emo.IsDismissalDateNull() && emo.DismissalDate >= reportReadinessSinceDate && emo.DismissalDate <= reportReadinessUntilDate)
                {
                    dismissedWorkers.Add(worker);
                    continue;
                }
                else if (emo.IsDismissed && emo.IsDismissed && (emo.IsDismissalDateNull() || emo.DismissalDate < reportReadinessSinceDate))
                {
                    continue;
                }
                else
                {
                    // People listed as working never show a dismissal date, even when one is
                    // recorded after the period.
                    worker.Дата_приказа_об_увольнении = null;
                }
                workers.Add(worker);
            };


            // Takes the first debtor row for the debtor, or null when none exists.
            DebtorTable.DebtorRow eventToCurrentDateNotification = PersonRecordLoader.LoadByGuid(manProcRow.DebtorId).Debtors.FirstOrDefault();

            string dateNotify = string.Empty;
            // && binds tighter than ||, so the date is shown either when there is no report date,
            // or when a notification date exists on or before the report date. A notification on
            // 15.05 with a report date of 01.05 leaves the field empty.
            if (dateReport == null || eventToCurrentDateNotification != null && dateReport != null
                                   && !eventToCurrentDateNotification.IsNotificationDateNull() && eventToCurrentDateNotification.NotificationDate <= dateReport.Value)
            {
                dateNotify = eventToCurrentDateNotification != null &&
                             !eventToCurrentDateNotification.IsNotificationDateNull()
                    ? eventToCurrentDateNotification.NotificationDate.ToString("D")
                    : string.Empty;
            }

            return new GARTARO.Data.CS.ManagerProcedure.Report.Models.Работники()
            {
                Дата_уведомления = dateNotify,
                Работающие = workers.ToArray(),
                Уволенные = dismissedWorkers.ToArray()
            };
        }
    }
}
