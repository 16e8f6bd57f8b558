/*
 * Builds the ReceiptGroup for a procedure: schedule entries are split into completed items inside
 * the reporting period and pending items, and the group date is the debtor's decision date. The
 * row overload loads the entries and the debtor through repositories, the context overload reads
 * them from the context's Adjustments and PortfolioLink. The optional date cuts the period short
 * and hides a decision date that comes after it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using App.Core;
using App.Forms2;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataSync;

namespace Reports2
{
    internal class ScheduleBuilder2
    {
        public static ReceiptGroup BuildSchedule(ManagerProcedureDataSet.ManagerProcedureRow row, DateTime? date = null)
        {
            List<Document2> pending = new List<Document2>();
            List<Document2> completed = new List<Document2>();
            // The period starts at DateValue13 when Column36 is set, otherwise at DateValue1, and
            // ends at DateValue8 when Column15 is set, otherwise at DateValue2.
            DateTime periodStart;
            if (row.IsColumn36Null())
            {
                periodStart = row.DateValue1;
            }
            else
            {
                periodStart = row.DateValue13;
            }
            DateTime periodEnd;
            if (row.IsColumn15Null())
            {
                periodEnd = row.DateValue2;
            }
            else
            {
                periodEnd = row.DateValue8;
            }
            // A given date earlier than the period end becomes the new end, so entries after it no
            // longer count as completed.
            if (date.HasValue && periodEnd > date.Value)
            {
                periodEnd = date.Value;
            }
            foreach (App.Data4.ReportDataSet.ScheduleEntry entry in RecordRepository.LoadByIdOnConnection(row.DebtorId, null).ScheduleEntries)
            {
                // Each name part missing in the entry becomes StringTable.EmptyValueText before
                // formatting with StringTable.CachedString710, and the result is trimmed.
                string name = string.Format(StringTable.CachedString710(),
                    !entry.IsLastNameNull() ? entry.LastName : StringTable.EmptyValueText(),
                    !entry.IsFirstNameNull() ? entry.FirstName : StringTable.EmptyValueText(),
                    !entry.IsMiddleNameNull() ? entry.MiddleName : StringTable.EmptyValueText()).Trim();
                Document2 document = new Document2();
                document.Name = name;
                document.Description = entry.Relation;
                document.Date = entry.IsEventDateNull() ? null : entry.EventDate.ToString(StringTable.CachedString961());
                // A finished entry dated inside the period is completed and keeps its date. An
                // unfinished entry, or a finished one dated after the period end, goes to pending
                // with its date cleared. A finished entry dated before the period start is left
                // out.
                if (entry.IsFinished && entry.EventDate >= periodStart && entry.EventDate <= periodEnd)
                {
                    completed.Add(document);
                }
                else if (!entry.IsFinished || !entry.IsFinished || !(entry.EventDate < periodStart))
                {
                    document.Date = null;
                    pending.Add(document);
                }
            }
            DebtorTable.DebtorRow debtor = PersonRecordLoader.LoadByGuid(row.DebtorId).Debtors.FirstOrDefault();
            string decisionDate = string.Empty;
            // The decision date is shown when no date is given, or when the debtor has one on or
            // before the date; without a debtor or decision date it stays empty.
            if (!date.HasValue || debtor != null && date.HasValue && !debtor.IsDecisionDateNull() && debtor.DecisionDate <= date.Value)
            {
                decisionDate = debtor != null && !debtor.IsDecisionDateNull() ? debtor.DecisionDate.ToString(StringTable.CachedString961()) : string.Empty;
            }
            ReceiptGroup group = new ReceiptGroup();
            group.Date = decisionDate;
            group.Items = pending.ToArray();
            group.Attachments = completed.ToArray();
            return group;
        }

        /// <summary>
        /// Same rules as the row overload, reading entries from context.Adjustments and the
        /// decision date from context.PortfolioLink.
        /// </summary>
        public static ReceiptGroup BuildSchedule(PersonalPropertyContext context, DateTime? date = null)
        {
            List<Document2> pending = new List<Document2>();
            List<Document2> completed = new List<Document2>();
            DateTime periodStart;
            if (context.OwnerLink.IsColumn36Null())
            {
                periodStart = context.OwnerLink.DateValue1;
            }
            else
            {
                periodStart = context.OwnerLink.DateValue13;
            }
            DateTime periodEnd;
            if (context.OwnerLink.IsColumn15Null())
            {
                periodEnd = context.OwnerLink.DateValue2;
            }
            else
            {
                periodEnd = context.OwnerLink.DateValue8;
            }
            if (date.HasValue && periodEnd > date.Value)
            {
                periodEnd = date.Value;
            }
            foreach (App.Data4.ReportDataSet.ScheduleEntry entry in context.Adjustments.ScheduleEntries)
            {
                string name = string.Format(StringTable.CachedString710(),
                    !entry.IsLastNameNull() ? entry.LastName : StringTable.EmptyValueText(),
                    !entry.IsFirstNameNull() ? entry.FirstName : StringTable.EmptyValueText(),
                    !entry.IsMiddleNameNull() ? entry.MiddleName : StringTable.EmptyValueText()).Trim();
                Document2 document = new Document2();
                document.Name = name;
                document.Description = entry.Relation;
                document.Date = entry.IsEventDateNull() ? null : entry.EventDate.ToString(StringTable.CachedString961());
                if (entry.IsFinished && entry.EventDate >= periodStart && entry.EventDate <= periodEnd)
                {
                    completed.Add(document);
                }
                else if (!entry.IsFinished || !entry.IsFinished || !(entry.EventDate < periodStart))
                {
                    document.Date = null;
                    pending.Add(document);
                }
            }
            string decisionDate = string.Empty;
            if (!date.HasValue || context.PortfolioLink != null && date.HasValue && !context.PortfolioLink.IsDecisionDateNull() && context.PortfolioLink.DecisionDate <= date.Value)
            {
                decisionDate = context.PortfolioLink != null && !context.PortfolioLink.IsDecisionDateNull() ? context.PortfolioLink.DecisionDate.ToString(StringTable.CachedString961()) : string.Empty;
            }
            ReceiptGroup group = new ReceiptGroup();
            group.Date = decisionDate;
            group.Items = pending.ToArray();
            group.Attachments = completed.ToArray();
            return group;
        }
    }
}
