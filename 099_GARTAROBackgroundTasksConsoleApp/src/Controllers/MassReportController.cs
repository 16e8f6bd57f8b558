/*
 * Moves a mass report forward through a fixed sequence of workflow statuses, running one handler
 * per status. ChangeStatus is the only public entry point. It finds the current and target
 * positions in WorkflowOrder, then calls each intermediate handler from ReportStatusTransition in
 * turn, stopping as soon as a handler leaves the report's Status unequal to its step. Most
 * handlers end in UpdateReportInfoByStatus, which stamps the status, dates and current quarter on
 * the Report object and reports progress through the optional sendMessage callback. The preparing
 * step also marks the report's .doc file read-only, and the creditor step hands the report to
 * CreditorSentController for creditors with a valid e-mail before changing status.
 */
using GARTARO.BackgroundTasks.ConsoleApp.Core.Operations;
using GARTARO.DBHelpers;
using GARTARO.MassReport.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain;
using OBVEVO.Domain.FileStorage;
using OBVEVO.Domain.MassReport;
using OBVEVO.Domain.MassReport.CreditorSent;
using OBVEVO.SharpUtils;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Threading;

namespace GARTARO.BackgroundTasks.ConsoleApp.Core.Controllers
{
    /// <summary>
    /// All members are static, and the class keeps no per-instance state.
    /// </summary>
    class MassReportController
    {
        /// <summary>
        /// Сохранить данные отчёта
        /// </summary>
        /// <param name="reportInfo">Данные отчёта</param>
        private static void StoreReport(Report reportInfo, Action<string> sendMessage = null)
        {
        }

        /// <summary>
        /// Готовы к утверждению
        /// </summary>
        /// <param name="reportInfo"></param>
        private static void PreapreReport(Report reportInfo, Action<string> sendMessage = null)
        {
            // The file is locked before the status changes. ChangeDocumentEditability logs and
            // swallows its own errors and returns quietly when the file is missing, so Ready is
            // set even if the attribute could not be applied.
            ChangeDocumentEditability(reportInfo, false, sendMessage);

            UpdateReportInfoByStatus(reportInfo, ReportStatus.Ready, sendMessage);
        }

        /// <summary>
        /// Утвердить отчёт
        /// </summary>
        /// <param name="reportInfo"></param>
        private static void ApproveReport(Report reportInfo, Action<string> sendMessage = null)
        {
            UpdateReportInfoByStatus(reportInfo, ReportStatus.Approved, sendMessage);
        }

        /// <summary>
        /// Отправлен
        /// </summary>
        /// <param name="reportInfo"></param>
        private static void SendReport(Report reportInfo, Action<string> sendMessage = null)
        {
            UpdateReportInfoByStatus(reportInfo, ReportStatus.Sent, sendMessage);
        }

        /// <summary>
        /// Отправить отчёт кредиторам
        /// </summary>
        /// <param name="reportInfo"></param>
        private static void CreditorSendReport(Report reportInfo, Action<string> sendMessage = null)
        {
            // Попытка отправить отчет
            try
            {
                // Only creditors whose IsValidEmail is true end up here, and each rejected one is
                // named to sendMessage.
                List<SentReportCreditor> creditorsForSent = new List<SentReportCreditor>();

                using (IDbConnection AuConnection = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    var creditors = ReportSentCreditorsDAO.GetCreditorsByProcedure(AuConnection, reportInfo.ManProcId);

                    creditors.ForEach(x =>
                    {
                        if(x.IsValidEmail)
                        {
                            creditorsForSent.Add(x);
                        }
                        else
                        {
                            sendMessage?.Invoke("У кредитора " + x.CreditorName + " указана некорректная электронная почта");
                        }

                    });

                    // With no valid recipient the method returns without changing Status, so
                    // ChangeStatus sees the step as not applied and stops.
                    if(!creditorsForSent.Any())
                    {
                        sendMessage?.Invoke("Отсутствуют кредиторы для отправки отчёта");
                        return;
                    }

                    // The generation controller wraps a MassReportDAO on the same open connection
                    // and is disposed when the send finishes, whatever the result.
                    using (GenerationReportAuPhysicalController generationReportAuPhysicalController = new GenerationReportAuPhysicalController(new MassReportDAO(AuConnection), sendMessage))
                    {
                        bool status = CreditorSentController.SentSingleReportToCreditors(reportInfo, creditorsForSent, generationReportAuPhysicalController);

                        // A false result also leaves the status untouched, which makes
                        // ChangeStatus stop at this step.
                        if (!status)
                        {
                            return;
                        }
                    }
                }

                // This runs after both using blocks have closed the connection, which the status
                // update does not need.
                UpdateReportInfoByStatus(reportInfo, ReportStatus.CreditorSent, sendMessage);
            }
            catch(Exception ex)
            {
                // The error is logged with the debtor and procedure names and then rethrown, so it
                // leaves ChangeStatus, and the steps already completed keep their effects.
                Logs<MassReportController>.LogError("При отправке отчета " + reportInfo.DebtorName + " (" + reportInfo.ProcedureShortName + ") произошла ошибка, он будет пропущен.", ex);

                throw;
            }
        }

        /// <summary>
        /// Изменить статус отчета и вового статуса
        /// </summary>
        /// <param name="reportInfo">Данные о отчете</param>
        public static void ChangeStatus(Report reportInfo, ReportStatus targetStatus, Action<string> sendMessage = null, CancellationToken ct = default)
        {
            // Cancellation is checked only here and between steps; a handler that is already
            // running is not interrupted.
            if (ct.IsCancellationRequested) return;

            var ws = WorkflowOrder;
            int targetIdx = ws.IndexOf(targetStatus);
            // IndexOf returns -1 for a status without a handler, such as None, so such a target is
            // ignored.
            if (targetIdx == -1) return; // неизвестный итоговый статус

            // None maps to -1 so the walk begins at the first step. A current status missing from
            // WorkflowOrder also yields -1 and is treated the same way.
            int currentIdx = reportInfo.Status == ReportStatus.None ? -1 : ws.IndexOf(reportInfo.Status);
            // Example: with the current status at position 1 and the target at position 3, the
            // loop runs the handlers at positions 2 and 3. A target at position 1 or earlier
            // changes nothing.
            if (targetIdx <= currentIdx) return; // уже на целевом/выше

            // Двигаемся строго по порядку шагов
            for (int i = currentIdx + 1; i <= targetIdx; i++)
            {
                if (ct.IsCancellationRequested) return;

                var step = ws[i];
                // Each handler gets the same Report instance and must set its Status to step
                // itself, because the check below relies on that.
                ReportStatusTransition[step](reportInfo, sendMessage);

                // Если шаг не применился - прерываем без дальнейшего перехода
                if (reportInfo.Status != step)
                {
                    // Steps already run in this walk are not undone; only the remaining steps are
                    // skipped.
                    sendMessage?.Invoke("Статус отчёта не изменился, отмена изменений");
                    return;
                }
            }
        }


        /// <summary>
        /// Получить статус отчета в виде строки по его заданному значению
        /// </summary>
        /// <param name="status">Статус отчета</param>
        /// <returns></returns>
        private static string GetAssignedStatusText(ReportStatus status)
        {
            return "Отчёту присвоен статус «" + GetReportStatusName(status) + "»";
        }

        /// <summary>
        /// Получить имя статуса отчета
        /// </summary>
        /// <param name="status">Статус отчета</param>
        /// <returns></returns>
        private static string GetReportStatusName(ReportStatus status)
        {
            // None and any value without a case fall through to the default text.
            switch (status)
            {
                case ReportStatus.Stored:
                    return "На редактировании";
                case ReportStatus.Ready:
                    return "Готов";
                case ReportStatus.Approved:
                    return "Утвержден";
                case ReportStatus.Sent:
                    return "Отправлен";
                case ReportStatus.CreditorSent:
                    return "Отправлен кредиторам";
                default:
                    return "Неопознанный статус";
            }
        }

        /// <summary>
        /// Обновить информацию отчета по заданном статусу и сохранить
        /// </summary>
        /// <param name="reportInfo">Данные об отчете</param>
        /// <param name="establishedStatus">Статус отчета</param>
        private static void UpdateReportInfoByStatus(Report reportInfo, ReportStatus establishedStatus, Action<string> sendMessage = null)
        {
            // Every transition re-derives the reporting period from the quarter containing today,
            // and StoredDate below is likewise overwritten on each status change.
            Quarter quarter = QuarterHelper.GetQuarterByDate(DateTime.Now);

            reportInfo.Status = establishedStatus;

            reportInfo.StoredDate = DateTime.Now;

            reportInfo.PeriodStartDate = quarter.StartDate;

            reportInfo.PeriodEndDate = quarter.EndDate;

            // The >= comparisons use the numeric values of ReportStatus. Any status at or above
            // Ready re-stamps ReadyDate, so a later step overwrites the date set by an earlier
            // one.
            if (reportInfo.Status >= ReportStatus.Ready)
            {
                reportInfo.ReadyDate = DateTime.Now;
            }

            if (reportInfo.Status >= ReportStatus.Approved)
            {
                reportInfo.ApproveDate = DateTime.Now;
            }

            // Equality here means only the Sent step stamps SentDate, and the CreditorSent step
            // leaves it as it was.
            if (reportInfo.Status == ReportStatus.Sent)
            {
                reportInfo.SentDate = DateTime.Now;
            }

            sendMessage?.Invoke(GetAssignedStatusText(establishedStatus));
        }

        /// <summary>
        /// Установить атрибут «Файл только для чтения» к файлу отчета, если присвоен соответствующий статус
        /// </summary>
        /// <param name="report">Данные о файле отчета</param>
        /// <param name="makeEditable">Включить/удалить атрибут</param>
        /// <param name="sendMessage">Сообщения о работе метода</param>
        private static void ChangeDocumentEditability(Report report, bool makeEditable, Action<string> sendMessage = null)
        {
            try
            {
                // The path is built from the procedure folder, the report subfolder name and
                // FileName plus ".doc". For example, folder P, subfolder R and name X give
                // P\R\X.doc on Windows.
                var reportPath = Path.Combine(Path.Combine(GetProcedureFolderPath(report.ManProcId), AMAFileStorage.Report.GetFolderName()), report.FileName + ".doc");

                if (!File.Exists(reportPath)) return;

                // When makeEditable is true, Normal clears every other attribute of the file, not
                // only read-only.
                File.SetAttributes(reportPath, makeEditable ? System.IO.FileAttributes.Normal : System.IO.FileAttributes.ReadOnly);

                if (sendMessage != null)
                {
                    sendMessage("Для отчёта проставлен атрибут «только для чтения»");
                }

            }
            catch (Exception e)
            {
                // Errors are logged and not rethrown, so the calling step carries on.
                Logs<MassReportController>.LogError("Произошла ошибка при смене атрибутов отчета", e);
            }
        }

        /// <summary>
        /// Получить путь к папке процедуры дела о банкротстве
        /// </summary>
        /// <param name="manProcId">ID процедуры</param>
        /// <returns></returns>
        private static string GetProcedureFolderPath(Guid manProcId)
        {

            return FileStorageBO.GetProcedureFolderPath(manProcId);

        }



        private delegate void ReportTransitionHandler
                (Report report, Action<string> sendMessage = null);

        /// <summary>
        /// Each workflow status maps to the handler that applies it, and a status not listed here
        /// cannot be reached by ChangeStatus. Static initializers run in textual order, so
        /// WorkflowOrder must stay below this field, or it would read a null dictionary and the
        /// type initializer would fail. ChangeStatus treats positions in that list, not enum
        /// values, as the step order.
        /// </summary>
        private static readonly Dictionary<ReportStatus, ReportTransitionHandler> ReportStatusTransition =
            new Dictionary<ReportStatus, ReportTransitionHandler>()
        {
            {ReportStatus.Stored,        StoreReport},
            {ReportStatus.Ready,      PreapreReport},
            {ReportStatus.Approved,     ApproveReport},
            {ReportStatus.Sent,  SendReport},
            {ReportStatus.CreditorSent,  CreditorSendReport},
        };

        // Порядок статусов рабочего процесса
        private static readonly List<ReportStatus> WorkflowOrder =
            new List<ReportStatus>(ReportStatusTransition.Keys);
    }
}
