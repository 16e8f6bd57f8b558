/*
 * Builds the court-case section of a personal report from a manager-procedure row. The court name
 * comes from the linked contact record, and the case number, dates and wording come from the row.
 * The extension fields come from the procedure's extension history. Both Collect overloads produce
 * the same object and differ only in how the contact is looked up. Each passes the row's own
 * extension date into GetProcedureContinueHistory by reference, and that method may replace or
 * clear it, so Продлена_до reflects the history as of the report date rather than the raw column.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using OBVEVO.Data;
using OBVEVO.Common;
using GARTARO.ReportPreviewPersonal.Report.Models;
using GARTARO.ReportPreviewPersonal.Report.Helpers;
using OBVEVO.Data.BO;
using OBVEVO.Domain.Procedures;

namespace GARTARO.ReportPreviewPersonal.Report.DataCollect
{
    public class CourtCaseData
    {
        /// <summary>
        /// Reads the contact by id through ContactBO. If no contact row is found, it returns an
        /// empty case object and fills no other field.
        /// </summary>
        public static СудебноеДело Collect(ManagerProcedureDS.ManagerProcedureRow manProcRow, DateTime dateReport)
        {
            ContactDS contactDS = ContactBO.GetById(manProcRow.contact_id, null, null);
            if (contactDS.Contact.Count == 0)
                return new СудебноеДело();
            ContactDS.ContactRow contactRow = contactDS.Contact[0];

            // Seeded from the row's extension column. The history call below may overwrite or
            // clear it, so it is read only after that call.
            DateTime? procedureContinueDate = null;
            if (!manProcRow.Isprocedure_continueNull())
                procedureContinueDate = manProcRow.procedure_continue;
            Продление[] procedureContinueHistory = GetProcedureContinueHistory(
                ManagerProcedureBO.GetProcedureContinueHistorySortedAsc(manProcRow), dateReport, ref procedureContinueDate);

            // Nullable columns map to null. Назначен_АУ prefers the resolution date of the
            // manager's appointment and falls back to the appointment date. A beginFoundation of 0
            // selects "решение" and its genitive, and any other value selects "определение".
            // Признак_заявитель_должник is true only when the row has no declarant id and no
            // non-empty declarant name.
            return new СудебноеДело()
            {
                Суд = contactRow.IslastnameNull() ? null : contactRow.lastname,
                Номер = manProcRow.Isverdict_def_idNull() ? null : manProcRow.verdict_def_id,
                Даты = new ДатыСудебногоДела
                {
                    Принято_заявление = manProcRow.Isassembly_dateNull() ? null : XMLModelDateHelper.GetDateString(manProcRow.assembly_date),
                    Введена_процедура = XMLModelDateHelper.GetDateString(manProcRow.procedure_start),
                    Резолютивная_часть = manProcRow.Isproc_start_resoluteNull() ? null : XMLModelDateHelper.GetDateString(manProcRow.proc_start_resolute),
                    Резолютивная_часть_ау = manProcRow.Isassigned_manager_resoluteNull() ? null : XMLModelDateHelper.GetDateString(manProcRow.assigned_manager_resolute),
                    Назначен_АУ = manProcRow.Isassigned_manager_resoluteNull() ? 
                    XMLModelDateHelper.GetDateString(manProcRow.assigned_manager_date) :
                    XMLModelDateHelper.GetDateString(manProcRow.assigned_manager_resolute),
                    Конец = XMLModelDateHelper.GetDateString(manProcRow.procedure_finish),
                    Продлена_до = procedureContinueDate.HasValue ? XMLModelDateHelper.GetDateString(procedureContinueDate) : null,
                    История_продлений_процедуры = procedureContinueHistory.Any() ? procedureContinueHistory : null
                },
                Основание = (manProcRow.beginFoundation == 0) ? "решение" : "определение",
                ОснованиеРод = (manProcRow.beginFoundation == 0) ? "решения" : "определения",
                Признак_заявитель_должник = manProcRow.Isdeclarant_idNull() && (manProcRow.Isdeclarant_nameNull() || string.IsNullOrEmpty(manProcRow.declarant_name))
            };
        }

        /// <summary>
        /// Builds the same result as the row overload, but takes the contact from the buffer's
        /// lookup, which signals "not found" with a null row.
        /// </summary>
        public static СудебноеДело Collect(GARTARO.ReportPreviewPersonal.Models.ManagerReportPreviewDataBuffer dataBuffer, DateTime dateReport)
        {
            ContactDS.ContactRow contactRow = dataBuffer.ContactDsGetById(dataBuffer.ManagerProcedureRow.contact_id);
            if (contactRow == null)
                return new СудебноеДело();

            DateTime? procedureContinueDate = null;
            if (!dataBuffer.ManagerProcedureRow.Isprocedure_continueNull())
                procedureContinueDate = dataBuffer.ManagerProcedureRow.procedure_continue;
            Продление[] procedureContinueHistory = GetProcedureContinueHistory(
                ManagerProcedureBO.GetProcedureContinueHistorySortedAsc(dataBuffer.ManagerProcedureRow), dateReport, ref procedureContinueDate);

            return new СудебноеДело()
            {
                Суд = contactRow.IslastnameNull() ? null : contactRow.lastname,
                Номер = dataBuffer.ManagerProcedureRow.Isverdict_def_idNull() ? null : dataBuffer.ManagerProcedureRow.verdict_def_id,
                Даты = new ДатыСудебногоДела
                {
                    Принято_заявление = dataBuffer.ManagerProcedureRow.Isassembly_dateNull() ? null : XMLModelDateHelper.GetDateString(dataBuffer.ManagerProcedureRow.assembly_date),
                    Введена_процедура = XMLModelDateHelper.GetDateString(dataBuffer.ManagerProcedureRow.procedure_start),
                    Резолютивная_часть = dataBuffer.ManagerProcedureRow.Isproc_start_resoluteNull() ? null : XMLModelDateHelper.GetDateString(dataBuffer.ManagerProcedureRow.proc_start_resolute),
                    Резолютивная_часть_ау = dataBuffer.ManagerProcedureRow.Isassigned_manager_resoluteNull() ? null : XMLModelDateHelper.GetDateString(dataBuffer.ManagerProcedureRow.assigned_manager_resolute),
                    Назначен_АУ = dataBuffer.ManagerProcedureRow.Isassigned_manager_resoluteNull() ?
                    XMLModelDateHelper.GetDateString(dataBuffer.ManagerProcedureRow.assigned_manager_date) :
                    XMLModelDateHelper.GetDateString(dataBuffer.ManagerProcedureRow.assigned_manager_resolute),
                    Конец = XMLModelDateHelper.GetDateString(dataBuffer.ManagerProcedureRow.procedure_finish),
                    Продлена_до = procedureContinueDate.HasValue ? XMLModelDateHelper.GetDateString(procedureContinueDate) : null,
                    История_продлений_процедуры = procedureContinueHistory.Any() ? procedureContinueHistory : null
                },
                Основание = (dataBuffer.ManagerProcedureRow.beginFoundation == 0) ? "решение" : "определение",
                ОснованиеРод = (dataBuffer.ManagerProcedureRow.beginFoundation == 0) ? "решения" : "определения",
                Признак_заявитель_должник = dataBuffer.ManagerProcedureRow.Isdeclarant_idNull() && (dataBuffer.ManagerProcedureRow.Isdeclarant_nameNull() || string.IsNullOrEmpty(dataBuffer.ManagerProcedureRow.declarant_name))
            };
        }

        /// <summary>
        /// Returns the extensions in force by the report date and adjusts the current extension
        /// date through the ref argument. With an empty history it returns an empty array and
        /// leaves the date as passed.
        /// </summary>
        private static Продление[] GetProcedureContinueHistory(IEnumerable<ProcedureContinueInfo> continueInfos, DateTime reportDate, ref DateTime? procedureContinueDate)
        {
            List<Продление> result = new List<Продление>();
            if (!continueInfos.Any())
                return result.ToArray();
            // When any entry has neither a resolution date nor a court document date, the column
            // value is replaced. The new value is the earliest extension date after the report
            // date, or the latest extension date if none is later.
            if (continueInfos.Any(info => !info.CourtDocDate.HasValue && !info.ResoluteDate.HasValue))
            {
                continueInfos = continueInfos.OrderBy(e => e.ProcedureContinueDate);
                DateTime? lastDateAfterReportDate =
                    continueInfos.FirstOrDefault(e => (e.ProcedureContinueDate > reportDate))?.ProcedureContinueDate;
                procedureContinueDate = lastDateAfterReportDate ?? continueInfos.LastOrDefault()?.ProcedureContinueDate;
            }
            // With no current date, the latest extension date is used. The sequence is non-empty
            // here because of the early return above.
            DateTime historyDate = procedureContinueDate.HasValue ? procedureContinueDate.Value : continueInfos.Max(e => e.ProcedureContinueDate);
            // If no entry carries exactly this extension date, no history is built, and the method
            // returns an empty array with the date unchanged.
            ProcedureContinueInfo prev = continueInfos.FirstOrDefault(e => (e.ProcedureContinueDate == historyDate));
            if (prev != null)
            {
                DateTime? prevDate = prev.ResoluteDate ?? prev.CourtDocDate ?? reportDate;
                // An entry whose resolution date (or, lacking one, court document date) falls
                // after the report date was not yet in force, so the current date is cleared.
                // Example: entry A, resolved before the report date, extends to X; entry B,
                // resolved after it, extends to Y; the column holds Y. The date is cleared, only A
                // is listed, and the date becomes X below.
                if (prevDate.HasValue && ((prevDate.Value > reportDate) && (prev.ResoluteDate.HasValue || prev.CourtDocDate.HasValue)))
                {
                    procedureContinueDate = null;
                }
                // Keeps entries whose resolution date, or else court document date, is on or
                // before the report date, plus entries with neither date. It orders them by
                // GetHistoryDate.
                IOrderedEnumerable<ProcedureContinueInfo> histories =
                    continueInfos
                        .Where(e => ((e.ResoluteDate.HasValue && (e.ResoluteDate.Value <= reportDate)) || (!e.ResoluteDate.HasValue && (e.CourtDocDate.HasValue && (e.CourtDocDate.Value <= reportDate))) || (!e.CourtDocDate.HasValue && !e.ResoluteDate.HasValue)))
                        .OrderBy(e => GetHistoryDate(e));
                foreach (ProcedureContinueInfo history in histories)
                {
                    Продление Вёдение = new Продление();
                    // A missing court date becomes an empty string rather than null, and every
                    // date is written as dd.MM.yyyy.
                    Вёдение.Дата_судебного_акта = history.CourtDocDate == null ? "" : history.CourtDocDate.Value.ToString("dd.MM.yyyy");
                    Вёдение.Дата_резолютивной_части = history.ResoluteDate == null ? "" : history.ResoluteDate.Value.ToString("dd.MM.yyyy");
                    Вёдение.Дата_продления = history.ProcedureContinueDate.ToString("dd.MM.yyyy");
                    result.Add(Вёдение);
                }
                // Refills a cleared date with the extension date of the last listed entry in
                // GetHistoryDate order, which need not be the largest extension date. If nothing
                // is listed, the date stays null.
                if (!procedureContinueDate.HasValue)
                {
                    procedureContinueDate = histories.LastOrDefault()?.ProcedureContinueDate;
                }
            }
            return result.ToArray();
        }

        /// <summary>
        /// Sort key for the history: the resolution date, else the court document date, else the
        /// extension date.
        /// </summary>
        private static DateTime? GetHistoryDate(ProcedureContinueInfo item)
        {
            if (item.ResoluteDate.HasValue)
            {
                return item.ResoluteDate;
            }
            if (item.CourtDocDate.HasValue)
            {
                return item.CourtDocDate;
            }
            return item.ProcedureContinueDate;
        }
    }
}
