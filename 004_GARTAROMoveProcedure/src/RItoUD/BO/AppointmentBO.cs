/*
 * Creates one appointment (task) record for each dated action of a managed procedure, all inside
 * the caller's transaction. InsertAppointmentsByActions loads the user, the procedure's actions
 * and the debtor name once, then hands each action to InsertAppointmentsByAction. That method
 * skips actions without a deadline or base-date type, takes the due date from
 * CalculateAppointmentDateByAction and inserts the filled record. CalculateAppointmentDateByAction
 * picks a base date from the procedure row and shifts it through CalculateAppointmentDate.
 * IsMinDateOrNothing treats null, DateTime.MinValue and the 1900 sentinel date as "no date".
 */
using GARTARO.Domain;
using GARTARO.MoveProcedure.RItoUD.DAO;
using GARTARO.MoveProcedure.RItoUD.Models;
using Newtonsoft.Json;
using OBVEVO.SharpUtils.Actions;
using System;
using System.Collections.Generic;
using System.Data;

namespace GARTARO.MoveProcedure.RItoUD.BO
{
    class AppointmentBO
    {
        /// <summary>
        /// Every DAO uses the transaction's connection and receives tr on each call, so all reads
        /// and inserts belong to one transaction; nothing is committed here, which is left to
        /// whoever owns tr.
        /// </summary>
        public static void InsertAppointmentsByActions(ManagerProcedureRow mpRow, Guid userId, IDbTransaction tr)
        {

            ActionListDAO alDAO = new ActionListDAO(tr.Connection);
            UserDAO uDAO = new UserDAO(tr.Connection);
            UserRow user = uDAO.GetUserById(userId, tr);

            List<ActionListRow> actions = alDAO.GetByProcedureId(mpRow.ProcedureId, tr);

            string debtorName = DeptorDAO.GetDeptorName(tr.Connection, tr, mpRow.DeptorId);

            // Computed once per call, so every appointment of this batch gets the same
            // SendToGoogleCalendar flag.
            bool sendToGoogle = CheckSendGoogle(user.SchedullerOptions);

            AppointmentDAO dao = new AppointmentDAO(tr.Connection);
            foreach (ActionListRow row in actions)
            {
                InsertAppointmentsByAction(mpRow, row, debtorName, user, sendToGoogle, dao, tr);
            }
        }

        /// <summary>
        /// Returns true only when the scheduler options JSON contains "syncOther" and its value
        /// converts to true; null or empty options, or a missing key, give false. The value goes
        /// through Convert.ToBoolean, so a JSON boolean works, while a value it cannot convert
        /// throws.
        /// </summary>
        private static bool CheckSendGoogle(string schedullerOptions)
        {
            Dictionary<string, object> dSchedull = null;
            if (!String.IsNullOrEmpty(schedullerOptions))
            {
                dSchedull = JsonConvert.DeserializeObject<Dictionary<string, object>>(schedullerOptions);
            }
            return dSchedull != null && dSchedull.ContainsKey("syncOther") && Convert.ToBoolean(dSchedull["syncOther"]);
        }

        private static void InsertAppointmentsByAction(ManagerProcedureRow mpRow, ActionListRow actionRow, string debtorName, UserRow user, bool sendToGoogleCalendar, AppointmentDAO dao, IDbTransaction tr)
        {
            // An action with Deadline 0 or no FromDate has no due date, so no appointment is made
            // for it.
            if (actionRow.Deadline == 0 || String.IsNullOrEmpty(actionRow.FromDate))
                return;

            DateTime? appDate = CalculateAppointmentDateByAction(mpRow, actionRow);

            // If FromDate names no known type, or the chosen column is empty on the procedure row,
            // the calculated date stays DateTime.MinValue and the action is skipped here.
            if (IsMinDateOrNothing(appDate))
                return;

            Appointment item = new Appointment();
            item.ID = Guid.NewGuid();
            item.AuthorID = user.Id;
            item.Description = actionRow.Recommendations;
            item.ShortDescription = actionRow.Name;
            item.ManProcID = mpRow.ManprocId;
            item.DebtorID = mpRow.DeptorId;
            item.Notes = String.Empty;
            item.LawText = actionRow.Description;
            item.Done = false;
            item.Type = 1;
            item.Debtor = debtorName;
            // The action's priority is stored in Tag, while Priority is fixed at 0.
            item.Tag = actionRow.Priority;
            item.Priority = 0;
            item.RefID = actionRow.ActionId;
            item.AppointmentDate = appDate.Value;
            item.Casenumber = mpRow.VerdictId;
            item.TaskStatus = 1;
            item.AssigneeId = user.Id;
            item.SendToGoogleCalendar = sendToGoogleCalendar;

            List<TaskHistoryItem> histories = new List<TaskHistoryItem>();
            // The history starts with one creation entry stamped with local time and the author's
            // login, stored as a JSON array string.
            histories.Add(new TaskHistoryItem() { TaskDate = DateTime.Now, Descr = "Задача создана", UserName = user.Login });
            item.Histories = JsonConvert.SerializeObject(histories);

            dao.InsertAppointment(item, tr);
        }

        /// <summary>
        /// Maps FromDate to a date column of the procedure row and offsets it, with plannedDate as
        /// the fallback when no date results. Null comes only from the early guard when plannedDate
        /// is unusable; otherwise a DateTime is returned, possibly MinValue.
        /// </summary>
        private static DateTime? CalculateAppointmentDateByAction(ManagerProcedureRow mpRow, ActionListRow actionRow, DateTime? plannedDate = null)
        {
            if (actionRow.Deadline == 0 || String.IsNullOrEmpty(actionRow.FromDate))
                return !IsMinDateOrNothing(plannedDate) ? plannedDate.Value : (DateTime?)null;

            string type = actionRow.FromDate;
            string prep = String.Empty;
            if (!String.IsNullOrEmpty(actionRow.PrepositionOfTime))
                prep = actionRow.PrepositionOfTime;
            DateTime actDate = default(DateTime);
            DateTime? startDate = null;

            switch (type)
            {
                // For this type the procedure start is used when ProcStartResolute has no value.
                case "proc_start_resolute": var startResoluteDate = mpRow.ProcStartResolute;
                    if (startResoluteDate.HasValue)
                    {
                        startDate = mpRow.ProcStartResolute;
                    }
                    else
                    {
                        startDate = mpRow.ProcedureStart;
                    }
                    break;
                case "procedure_start": startDate = mpRow.ProcedureStart; break;
                case "publication_date": startDate = mpRow.PublicationDate; break;
                case "assigned_manager_date": startDate = mpRow.AssignedManagerDate; break;
                case "next_session_date": startDate = mpRow.NextSessionDate; break;
                case "procedure_finish": startDate = mpRow.ProcedureFinish; break;
                case "assembly_date": startDate = mpRow.AssemblyDate; break;
            }

            if (startDate.HasValue)
            {
                actDate = CalculateAppointmentDate(startDate.Value, prep, actionRow.SkipMonths, actionRow.SkipDays, actionRow.WorkDays);
            }

            // MinValue here means no base date was found (an unknown type or a null column), so a
            // valid plannedDate takes its place.
            if (actDate == DateTime.MinValue && !IsMinDateOrNothing(plannedDate))
                actDate = plannedDate.Value;

            return actDate;
        }

        /// <summary>
        /// The offset runs backward when preposition is the literal "За" and forward otherwise.
        /// Example in calendar-day mode: a start on the 20th with month 1, days 5, backward,
        /// becomes the 20th of the previous month, then the 15th. Months are applied before days,
        /// and AddMonths clamps to the month's last day, so the 31st moved into a 30-day month
        /// lands on the 30th.
        /// </summary>
        private static DateTime CalculateAppointmentDate(DateTime startDate, string preposition, int month, int days, bool workDays)
        {
            int isBefore = 1;
            DateTime DFrom = startDate;

            WorkCalendarManager calend = new WorkCalendarManager(OBVEVO.Common.Settings.Instance.AConnectedFMRoot);

            if (preposition == "За")
                isBefore = -1;
            if (month > 0)
                DFrom = DFrom.AddMonths(month * isBefore);
            // In working-day mode the result comes only from the work calendar, counted from
            // the month-shifted date.
            if (workDays)
            {
                // Backward counting passes a negative day count to GetFirstWorkDateForPeriod;
                // forward counting passes the positive count to GetLastWorkDateForPeriod.
                if (isBefore < 0)
                    DFrom = calend.GetFirstWorkDateForPeriod(DFrom, days * isBefore);
                else
                    DFrom = calend.GetLastWorkDateForPeriod(DFrom, days);
                return DFrom;
            }
            return DFrom.AddDays(days * isBefore);
        }

        private static bool IsMinDateOrNothing(DateTime? checkedDate)
        {
            if (!checkedDate.HasValue || checkedDate.Value == DateTime.MinValue)
                return true;

            // A value equal to this date also counts as empty, so it never becomes an appointment
            // date.
            DateTime minDate = new DateTime(1900, 1, 1);

            if (DateTime.Compare(checkedDate.Value, minDate) == 0)
                return true;

            return false;
        }
    }
}
