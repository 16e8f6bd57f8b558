/*
 * Builds the court-case part of a manager procedure report. BuildCourtCase loads the court contact
 * and the procedure's dates, and BuildContinueHistory trims the procedure's extension history to
 * the report date. Through a ref parameter it also hands back the extension end date to show. That
 * value starts as the procedure's stored continuation date and may be cleared or replaced, so
 * Продлена_до and the history list come from the same pass.
 */
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using OBVEVO.Data.BO;
using System;
using System.Linq;

namespace DebtorAccountsData
{
    internal class CourtCaseReportBuilder
    {
        public static СудебноеДело BuildCourtCase(OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow procedure, DateTime reportDate)
        {
            var contactData = OBVEVO.Data.BO.ContactBO.GetById(procedure.contact_id, null, null);
            // With no contact row, an empty case object is returned and nothing below runs,
            // including the history lookup.
            if (contactData.Contact.Count == 0)
            {
                return new СудебноеДело();
            }
            var contact = contactData.Contact[0];
            DateTime? nullable2;
            nullable2 = null;
            DateTime? procedureEndDate = nullable2;
            // The end date stays null unless a continuation date is stored.
            if (!procedure.Isprocedure_continueNull())
            {
                procedureEndDate = procedure.procedure_continue;
            }
            var procedureContinueInfos = BuildContinueHistory(OBVEVO.Data.BO.ManagerProcedureBO.GetProcedureContinueHistorySortedAsc(procedure), reportDate, ref procedureEndDate);
            // The setting only hides the list; the end date that BuildContinueHistory adjusted is
            // still used below.
            if (!OBVEVO.Common.Settings.Instance.AShowProcedureContinueHistory)
                procedureContinueInfos = new Продление[0];

            string baseString = string.Empty;
            string baseStringRod = string.Empty;
            // Codes 0 to 2 pick the nominative and genitive forms of the court act kind; any other
            // value leaves both strings empty.
            switch (procedure.beginFoundation)
            {
                case 0:
                    baseString = "решение";
                    baseStringRod = "решения";
                    break;
                case 1:
                    baseString = "определение";
                    baseStringRod = "определения";
                    break;
                case 2:
                    baseString = "постановление";
                    baseStringRod = "постановления";
                    break;
            }

            // Unset optional dates become null. Назначен_АУ prefers the resolution-part date and
            // falls back to assigned_manager_date. An empty history is stored as null rather than
            // as an empty array.
            return new СудебноеДело
            {
                Суд = !contact.IslastnameNull() ? contact.lastname : (string)null,
                Номер = !procedure.Isverdict_def_idNull() ? procedure.verdict_def_id : (string)null,
                Даты = new ДатыСудебногоДела
                {
                    Принято_заявление = !procedure.Isassembly_dateNull() ? GARTARO.Data.CS.ManagerProcedure.Report.Helpers.XMLModelDateHelper.GetDateString(new DateTime?(procedure.assembly_date)) : (string)null,
                    Введена_процедура = GARTARO.Data.CS.ManagerProcedure.Report.Helpers.XMLModelDateHelper.GetDateString(new DateTime?(procedure.procedure_start)),
                    Резолютивная_часть = !procedure.Isproc_start_resoluteNull() ? GARTARO.Data.CS.ManagerProcedure.Report.Helpers.XMLModelDateHelper.GetDateString(new DateTime?(procedure.proc_start_resolute)) : (string)null,
                    Резолютивная_часть_ау = !procedure.Isassigned_manager_resoluteNull() ? GARTARO.Data.CS.ManagerProcedure.Report.Helpers.XMLModelDateHelper.GetDateString(new DateTime?(procedure.assigned_manager_resolute)) : (string)null,
                    Назначен_АУ = !procedure.Isassigned_manager_resoluteNull() ? GARTARO.Data.CS.ManagerProcedure.Report.Helpers.XMLModelDateHelper.GetDateString(new DateTime?(procedure.assigned_manager_resolute)) : GARTARO.Data.CS.ManagerProcedure.Report.Helpers.XMLModelDateHelper.GetDateString(new DateTime?(procedure.assigned_manager_date)),
                    Конец = GARTARO.Data.CS.ManagerProcedure.Report.Helpers.XMLModelDateHelper.GetDateString(new DateTime?(procedure.procedure_finish)),
                    Продлена_до = procedureEndDate.HasValue ? GARTARO.Data.CS.ManagerProcedure.Report.Helpers.XMLModelDateHelper.GetDateString(procedureEndDate) : null,
                    История_продлений_процедуры = procedureContinueInfos.Any() ? procedureContinueInfos : null
                },
                Основание = baseString,
                ОснованиеРод = baseStringRod
            };
        }

        private static Продление[] BuildContinueHistory(System.Collections.Generic.IEnumerable<OBVEVO.Domain.Procedures.ProcedureContinueInfo> history, DateTime cutoffDate, ref DateTime? continueDate)
        {
            var procedureContinueInfos = new System.Collections.Generic.List<Продление>();
            // An empty history returns before continueDate is read, so the caller's end date is
            // left unchanged.
            if (history.Count() == 0)
            {
                return procedureContinueInfos.ToArray();
            }
            // From here on, continueDate must hold a value and some entry must have exactly that
            // continuation date, or these lines throw.
            var targetContinueDate = continueDate.Value;
            var last = history.Where(x => x.ProcedureContinueDate == targetContinueDate).ToList()[0];
            DateTime? nullable2;
            DateTime? nullable1;
            DateTime? nullable;
            if (last.CourtDocDate == null)
            {
                nullable2 = null;
                nullable1 = nullable2;
            }
            else
                nullable1 = last.CourtDocDate;
            nullable = nullable1;
            var date = nullable;
            nullable2 = last.CourtDocDate;
            // If the court act behind the current end date is dated after the cutoff, that
            // extension was not yet decided on the report date, so the end date is cleared; the
            // loop below may set it again from an earlier act.
            if (nullable2.HasValue && date.Value > cutoffDate)
            {
                continueDate = null;
            }
            // Holds the latest court act date seen so far, starting below any real date.
            date = DateTime.MinValue;
            // Entries without a court act date are always kept; dated ones are kept only up to the
            // cutoff.
            foreach (var item in history.Where(x => !x.CourtDocDate.HasValue || x.CourtDocDate.Value <= cutoffDate))
            {
                var продление = new Продление();
                var продление1 = продление;
                DateTime? courtDocDate = item.CourtDocDate;
                string str;
                if (!courtDocDate.HasValue)
                {
                    // A missing court act date is written as an empty string.
                    str = "";
                }
                else
                {
                    courtDocDate = item.CourtDocDate;
                    str = courtDocDate.Value.ToString("dd.MM.yyyy");
                }
                продление1.Дата_судебного_акта = str;
                продление.Дата_продления = item.ProcedureContinueDate.ToString("dd.MM.yyyy");
                nullable2 = item.CourtDocDate;
                if (nullable2.HasValue)
                {
                    nullable2 = item.CourtDocDate;
                    // The strict comparison means the first entry with the latest act date wins.
                    // Example: cutoff 01.06, with entries (continue 01.03, act 15.01), (01.09, act
                    // 20.05) and (01.12, act 10.07). The 01.12 entry is dropped, and continueDate
                    // becomes 01.03 and then 01.09.
                    if (nullable2.Value > date)
                    {
                        nullable2 = item.CourtDocDate;
                        date = nullable2.Value;
                        continueDate = item.ProcedureContinueDate;
                    }
                }
                procedureContinueInfos.Add(продление);
            }
            return procedureContinueInfos.ToArray();
        }
    }
}
