/*
 * Turns the process steps of a record into appointment rows, all inside one transaction that the
 * caller owns and later ends. CreateAppointments loads the manager procedure account, the steps
 * for the record's owner and the debtor name. It then reads a calendar flag from the account's
 * note JSON and passes each step to CreateAppointment. That method skips steps without a deadline
 * or start key and gets a due date from CalculateDate, which picks a record date by key and moves
 * it with ShiftDate. It then drops any date that IsEmptyDate treats as unset.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Data;
using App.Resources;
using DataAccess2;

namespace Contacts
{
    internal class AppointmentScheduler
    {
        /// <summary>
        /// Every reader and repository uses the transaction's connection, so all reads and saves
        /// run in one transaction. The manager procedure row must exist, because
        /// LoadManagerProcedure returns null when none is found.
        /// </summary>
        public static void CreateAppointments(RecordData record, Guid managerProcedureId, IDbTransaction transaction)
        {
            ProcessStepRepository stepRepository = new ProcessStepRepository(transaction.Connection);
            ManagerProcedureReader reader = new ManagerProcedureReader(transaction.Connection);
            AccountRecord manager = reader.LoadManagerProcedure(managerProcedureId, transaction);
            List<ProcedureAction> actions = stepRepository.GetSteps(record.OwnerId(), transaction);
            string debtorName = NameLookup.FindName(transaction.Connection, transaction, record.ParentId());
            bool sendToCalendar = ReadSendToCalendar(manager.Note());
            AppointmentRepository appointmentRepository = new AppointmentRepository(transaction.Connection);
            foreach (ProcedureAction action in actions)
            {
                CreateAppointment(record, action, debtorName, manager, sendToCalendar, appointmentRepository, transaction);
            }
        }

        /// <summary>
        /// Returns true only when the JSON object has the StringTable key and its value converts to
        /// true. An empty string, JSON null, a missing key or a null value give false, while
        /// malformed JSON or a string such as "yes" throws.
        /// </summary>
        private static bool ReadSendToCalendar(string settingsJson)
        {
            Dictionary<string, object> settings = null;
            if (!string.IsNullOrEmpty(settingsJson))
            {
                settings = JsonConvert.DeserializeObject<Dictionary<string, object>>(settingsJson);
            }
            return settings != null && settings.ContainsKey(StringTable.vk()) && Convert.ToBoolean(settings[StringTable.vk()]);
        }
        private static void CreateAppointment(RecordData record, ProcedureAction action, string debtorName, AccountRecord manager, bool sendToCalendar, AppointmentRepository repository, IDbTransaction transaction)
        {
            // This is the same guard as CalculateDate's first branch, so with no fallback passed,
            // that branch is never reached from here.
            if (action.DeadlineDays == 0 || string.IsNullOrEmpty(action.FromDate))
            {
                return;
            }
            System.Nullable<System.DateTime> appointmentDate = CalculateDate(record, action);
            // This also catches the MinValue that CalculateDate yields when the key matches no
            // case or the chosen record date is null.
            if (IsEmptyDate(appointmentDate))
            {
                return;
            }
            GARTARO.Domain.Appointment appointment = new GARTARO.Domain.Appointment();
            appointment.ID = Guid.NewGuid();
            // The manager account is both author and assignee. The step's Priority is stored in
            // Tag, while Priority stays 0.
            appointment.AuthorID = manager.AccountId();
            appointment.Description = action.Recommendations;
            appointment.ShortDescription = action.Name;
            appointment.ManProcID = new Guid?(record.SessionId());
            appointment.DebtorID = record.ParentId();
            appointment.Notes = string.Empty;
            appointment.LawText = action.Description;
            appointment.Done = false;
            appointment.Type = 1;
            appointment.Debtor = debtorName;
            appointment.Tag = action.Priority;
            appointment.Priority = 0;
            appointment.RefID = action.ActionId;
            appointment.AppointmentDate = appointmentDate.Value;
            appointment.Casenumber = record.Description();
            appointment.TaskStatus = 1;
            appointment.AssigneeId = manager.AccountId();
            appointment.SendToGoogleCalendar = sendToCalendar;
            // The history starts as one entry stamped with local time and the manager's first
            // name, saved as a JSON array string.
            List<GARTARO.Domain.TaskHistoryItem> histories = new List<GARTARO.Domain.TaskHistoryItem>();
            histories.Add(new GARTARO.Domain.TaskHistoryItem
            {
                TaskDate = DateTime.Now,
                Descr = StringTable.cVF(),
                UserName = manager.FirstName()
            });
            appointment.Histories = JsonConvert.SerializeObject(histories);
            repository.SaveAppointment(appointment, transaction);
        }

        /// <summary>
        /// Without a deadline or start key, it returns a non-empty fallback or null. Otherwise it
        /// maps the key to one record date and shifts it. An unknown key or a null date leaves
        /// MinValue, which a non-empty fallback replaces; with no fallback, MinValue is returned as
        /// a value, not null.
        /// </summary>
        private static System.Nullable<System.DateTime> CalculateDate(RecordData record, ProcedureAction action, System.Nullable<System.DateTime> fallback = null)
        {
            if (action.DeadlineDays == 0 || string.IsNullOrEmpty(action.FromDate))
            {
                if (!IsEmptyDate(fallback))
                {
                    return new DateTime?(fallback.Value);
                }
                return null;
            }
            string fromDate = action.FromDate;
            string preposition = string.Empty;
            if (!string.IsNullOrEmpty(action.PrepositionOfTime))
            {
                preposition = action.PrepositionOfTime;
            }
            System.DateTime result = default(DateTime);
            DateTime? dateTime = null;
            // This key prefers the end date and uses the start date only while the end date is
            // null.
            if (fromDate == StringTable.vM())
            {
                if (record.EndDate().HasValue)
                {
                    dateTime = record.EndDate();
                }
                else
                {
                    dateTime = record.StartDate();
                }
            }
            else if (fromDate == StringTable.vm())
            {
                dateTime = record.StartDate();
            }
            else if (fromDate == StringTable.vN())
            {
                dateTime = record.ExpiryDate();
            }
            else if (fromDate == StringTable.vn())
            {
                dateTime = record.ReviewDate();
            }
            else if (fromDate == StringTable.vO())
            {
                dateTime = record.RenewalDate();
            }
            else if (fromDate == StringTable.vo())
            {
                dateTime = record.DueDate();
            }
            else if (fromDate == StringTable.vP())
            {
                dateTime = record.LastSeenDate();
            }
            if (dateTime.HasValue)
            {
                result = ShiftDate(dateTime.Value, preposition, action.SkipMonths, action.SkipDays, action.WorkDays);
            }
            if (result == DateTime.MinValue && !IsEmptyDate(fallback))
            {
                result = fallback.Value;
            }
            return new DateTime?(result);
        }
        /// <summary>
        /// Shifts by whole months first, then by days, going backward when the preposition equals
        /// the StringTable key. Example: months 2, days 10, backward, no work days gives
        /// AddMonths(-2) then AddDays(-10); AddMonths clamps the day to a shorter month's end.
        /// Months of zero or less are ignored.
        /// </summary>
        private static DateTime ShiftDate(DateTime date, string preposition, int months, int days, bool workDays)
        {
            int direction = 1;
            DateTime shifted = date;
            App.Quarters.PeriodCalendar calendar = new App.Quarters.PeriodCalendar(AmaCore.AppConfig.k().ActiveFolder());
            if (preposition == StringTable.vs())
            {
                direction = -1;
            }
            if (months > 0)
            {
                shifted = shifted.AddMonths(months * direction);
            }
            if (workDays)
            {
                if (direction < 0)
                {
                    // Backward, the period calendar receives days * direction, so 5 arrives as -5;
                    // forward, AddDays2 gets the plain count.
                    shifted = calendar.SubtractDays(shifted, days * direction);
                }
                else
                {
                    shifted = calendar.AddDays2(shifted, days);
                }
                return shifted;
            }
            return shifted.AddDays((double)(days * direction));
        }
        /// <summary>
        /// Null, DateTime.MinValue and new DateTime(1900, 1, 1) at exactly midnight count as no
        /// date. Any other time on that day counts as set.
        /// </summary>
        private static bool IsEmptyDate(System.Nullable<System.DateTime> date)
        {
            if (!date.HasValue || date.Value == DateTime.MinValue)
            {
                return true;
            }
            System.DateTime emptyDate = new DateTime(1900, 1, 1);
            if (DateTime.Compare(date.Value, emptyDate) == 0)
            {
                return true;
            }
            return false;
        }
    }
}
