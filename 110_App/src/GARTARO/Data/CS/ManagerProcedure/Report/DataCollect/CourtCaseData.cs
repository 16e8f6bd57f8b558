/*
 * Builds the court case section of a procedure report: court name, case number, key dates, the
 * kind of court act and the history of procedure extensions up to the report date. Collect reads
 * the first court row for the procedure and the procedure row's own fields, then hands the
 * extension history to MapListProcedureContinueInfo, which filters it by report date and, through
 * a ref parameter, adjusts the extension date shown as Продлена_до.
 */
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using AmaCore;
using App.Mail.Tracking;
using CreditorRegistry;
using DataAccess;
using DataSync;
using OBVEVO.Domain.Procedures;
using System;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.Data.CS.ManagerProcedure.Report.DataCollect
{
    /// <summary>
    /// Сбор данных из таблицы "Судебное дело"
    /// </summary>
    class CourtCaseData
    {
        /// <summary>
        /// Собрать данные о судебном деле
        /// </summary>
        /// <param name="manProcRow">Запись процедуры</param>
        /// <param name="dateReport">Дата отчёта</param>
        public static СудебноеДело Collect(ManagerProcedureDataSet.ManagerProcedureRow manProcRow, DateTime dateReport)
        {
            // When no court row exists an empty section is returned and none of the procedure
            // dates are read.
            BankContactCollection courtListDS = AddressRepository.LoadByKey(manProcRow.IdentifierValue2, null, null);
            if (courtListDS.ediList.Count == 0)
            {
                return new СудебноеДело();
            }
            BankContactCollection.ContactRow courtListRow = courtListDS.ediList[0];

            DateTime? procedureContinue = null;

            if (!manProcRow.IsColumn15Null())
            {
                procedureContinue = manProcRow.DateValue8;
            }

            // procedureContinue is passed by ref and may be cleared or replaced from the history,
            // so it must be set before this call and read only after it.
            Продление[] procedureContinueInfoHists = MapListProcedureContinueInfo(ProcedureService.GetContinueInfosAscending(manProcRow), dateReport, ref procedureContinue);

            // With this setting off the history is dropped, but the extension date already
            // adjusted by the mapping is kept.
            if (!AppConfig.GetInstance().UseSignatureStamp)
            {
                procedureContinueInfoHists = new Продление[0];
            }

            string reasonRod;
            string reason;

            // ShortValue1 selects the kind of court act in nominative and genitive form; any other
            // code gives empty strings.
            switch (manProcRow.ShortValue1)
            {
                case 0:
                    reason = "решение";
                    reasonRod = "решения";
                    break;
                case 1:
                    reason = "определение";
                    reasonRod = "определения";
                    break;
                case 2:
                    reason = "постановление";
                    reasonRod = "постановления";
                    break;
                default:
                    reason = string.Empty;
                    reasonRod = string.Empty;
                    break;
            }

            // Назначен_АУ falls back to DateValue3 when Column37 is null, the same check that
            // leaves Резолютивная_часть_ау null; an empty history is reported as null rather than
            // as an empty array.
            return new СудебноеДело
            {
                Суд = courtListRow.IsEmpty() ? null : courtListRow.name,
                Номер = manProcRow.IsEmptyBankruptNum() ? null: manProcRow.BankruptNum,
                Даты = new ДатыСудебногоДела
                {
                    Принято_заявление = manProcRow.IsColumn03Null() ? null : DateFormatter.FormatDate(manProcRow.DateValue5),
                    Введена_процедура = DateFormatter.FormatDate(manProcRow.DateValue1),
                    Резолютивная_часть = manProcRow.IsColumn36Null() ? null : DateFormatter.FormatDate(manProcRow.DateValue13),
                    Резолютивная_часть_ау = manProcRow.IsColumn37Null() ? null : DateFormatter.FormatDate(manProcRow.DateValue14),
                    Назначен_АУ = manProcRow.IsColumn37Null() ? DateFormatter.FormatDate(manProcRow.DateValue3) : DateFormatter.FormatDate(manProcRow.DateValue14),
                    Конец = DateFormatter.FormatDate(manProcRow.DateValue2),
                    Продлена_до = procedureContinue.HasValue ? DateFormatter.FormatDate(procedureContinue) : null,
                    История_продлений_процедуры = procedureContinueInfoHists.Any() ? procedureContinueInfoHists : null
                },
                Основание = reason,
                ОснованиеРод = reasonRod,
            };
        }


        /// <summary>
        /// Фильтрация списка продления по дате отчёта
        /// </summary>
        /// <param name="procedureContinueHistList">Список продлений</param>
        /// <param name="dateReport">Дата для отчёта</param>
        /// <param name="procedureContinue">Дата продления</param>
        private static Продление[] MapListProcedureContinueInfo(IEnumerable<ProcedureContinueInfo> procedureContinueHistList, DateTime dateReport,
            ref DateTime? procedureContinue)
        {
            var result = new List<Продление>();

            // With no history the ref date is returned unchanged.
            if (procedureContinueHistList.Count() == 0)
            {
                return result.ToArray();
            }

            // A set continuation date is looked up in the history; with no date or no matching entry nothing is cleared.
            var procContinue = procedureContinue;
            var procEndProc = procContinue.HasValue ? procedureContinueHistList.FirstOrDefault(x => x.ProcedureContinueDate == procContinue.Value) : null;
            DateTime? procedureEndDate = procEndProc?.CourtDocDate;
            // If the court act for the current extension is dated after the report, that extension
            // is cleared; the loop below may then set one from an earlier act.
            if (procedureEndDate != null && procedureEndDate.Value > dateReport)
            {
                procedureContinue = null;
            }
            var lastDate = DateTime.MinValue;

            // Entries with an undated court act are always kept, dated ones only up to the report
            // date, and input order is preserved in the result.
            foreach (var procedureContinueItem in procedureContinueHistList.Where(x => (x.CourtDocDate != null && x.CourtDocDate <= dateReport) || x.CourtDocDate == null))
            {
                var procedureContinueInfoHist = new Продление();
                procedureContinueInfoHist.Дата_судебного_акта = procedureContinueItem.CourtDocDate?.ToString("dd.MM.yyyy") ?? "";
                procedureContinueInfoHist.Дата_продления = procedureContinueItem.ProcedureContinueDate.ToString("dd.MM.yyyy");
                // Among kept entries, the one with the latest court act date sets the extension
                // date; undated acts never do, and ties keep the first one seen. Example: acts on
                // 01.02 and 01.05 extending to 01.06 and 01.09 with report date 15.04 drop the
                // second entry and give 01.06.
                if (procedureContinueItem.CourtDocDate != null && procedureContinueItem.CourtDocDate.Value > lastDate)
                {
                    lastDate = procedureContinueItem.CourtDocDate.Value;
                    procedureContinue = procedureContinueItem.ProcedureContinueDate;
                }
                result.Add(procedureContinueInfoHist);
            }

            return result.ToArray();
        }
    }
}
