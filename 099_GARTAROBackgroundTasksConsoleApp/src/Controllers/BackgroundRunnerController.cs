/*
 * Runs two resumable background jobs over a set of manager procedures kept as JSON in a task
 * record: generating quarterly reports and sending them to creditors. Each entry point
 * deserializes the task JSON and picks the entries still at None. It hands them one at a time to a
 * per-item method, which writes the entry's outcome back into the shared dictionary and saves the
 * JSON after the item. When the loop ends without cancellation, the task throws if nothing in the
 * whole list is Completed. Per-item work looks up the mass report row for the current quarter,
 * keyed by procedure id and quarter end date, to decide whether to go on. On skip or error it
 * deletes the BackgroundProcessing row or clears the background mark, then raises SendJsonEvent so
 * a listener can refresh.
 */
using GARTARO.BackgroundTasks.DAO;
using OBVEVO.Domain.BackgroundTasks.Operation;
using System;
using System.Linq;
using System.Threading;
using OBVEVO.Domain.BackgroundTasks;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using Newtonsoft.Json;
using GARTARO.BackgroundTasks.ManagerReportAU;
using GARTARO.DBHelpers;
using GARTARO.MassReport.Data;
using OBVEVO.Domain.MassReport;
using System.Collections.Generic;
using GARTARO.BackgroundTasks.ConsoleApp.Core.Operations;
using OBVEVO.SharpUtils;
using System.Data;
using GARTARO.ReportPreviewPersonal.Models.ValidationReport;
using Report = GARTARO.ReportPreviewPersonal.Report;
using GARTARO.ReportPreviewPersonal.Controllers;
using System.IO;

namespace GARTARO.BackgroundTasks.ConsoleApp.Core.Controllers
{
    /// <summary>
    /// Instances keep no per-run state apart from the event; everything a run needs travels through
    /// the deserialized GenerationReportAU and the task info passed into each call.
    /// </summary>
    public class BackgroundRunnerController
    {
        /// <summary>
        /// Optional callback. UpdateView invokes it with UpdateViewForNewData and the task info
        /// after deletions, cleared marks and saved progress; when it is unassigned, nothing is
        /// raised because of the null-conditional invoke.
        /// </summary>
        public Action<BackgroundTasksPipeEventType, object> SendJsonEvent;

        /// <summary>
        /// Skipped, Missed, Error and None all count as not completed here; only Completed returns
        /// false.
        /// </summary>
        private static bool CheckIsNotComplited(ManagerProcedureInfo info)
        {
            return !CheckByStatus(info.GenerationReportStatus, GenerationReportStatusType.Completed);
        }

        /// <summary>
        /// The params array lets one status be tested against several values; the only caller
        /// passes a single value.
        /// </summary>
        private static bool CheckByStatus(GenerationReportStatusType statusType, params GenerationReportStatusType[] values)
        {
            return values.Contains(statusType);
        }

        /// <summary>
        /// Deserializes the task, processes pending procedures over one shared DAO and leaves the
        /// per-item statuses and saving to GenerationReportAU. Cancellation ends it quietly,
        /// without the all-failed check.
        /// </summary>
        public void DoGenerationReportAU(BackgroundTasksInfo backgroundTasksInfo, CancellationToken ct)
        {
            // This object is the only record of per-procedure progress for the run; per-item
            // methods change its statuses and serialize it back into the task info.
            var reportList = JsonConvert.DeserializeObject<GenerationReportAU>(backgroundTasksInfo.TaskOperationJson);

            // This connection is shared by every procedure in the run through one DAO and is
            // disposed when the run ends.
            var connection = DbConnectionUtils.GetConnectionByConfig();
            try
            {

            // The connection is opened only when it is not already open, so a connection handed
            // back open is used as is.
            if (connection.State != ConnectionState.Open)
            {
                connection.Open();
            }

            // The DAO wraps the shared connection and is passed to each item, which also gives it
            // to the report controller it creates.
            var massReportDAO = new MassReportDAO(connection);

            // Only None entries are processed, so a task resumed from its saved JSON skips
            // procedures already Completed, Skipped, Missed or in Error.
            var generationReports =
                reportList
                .ManagerProcedures
                .Where(x => x.Value.GenerationReportStatus == GenerationReportStatusType.None)
                .ToDictionary(x => x.Key, x => x.Value);

            // The count covers only pending entries: a list of 10 procedures with 4 already
            // Completed reports 6.
            backgroundTasksInfo.AddTaskDetail($"Запуск фонового формирования отчетов АУ для {generationReports.Count} процедур");

            // An exception from an item's work is caught inside GenerationReportAU and recorded as
            // Error, so the loop moves on to the next procedure.
            foreach (var item in generationReports)
            {
                // Checked before each item, so cancellation prevents the next procedure from
                // starting; an item already running checks the token itself between steps.
                if (ct.IsCancellationRequested)
                {
                    break;
                }

                GenerationReportAU(item, reportList, massReportDAO, backgroundTasksInfo, ct);
            }

            // Returning here instead of running the check below means a cancelled run is never
            // reported as all-skipped, even when nothing completed.
            if (ct.IsCancellationRequested)
            {
                return;
            }

            // Fails the whole task only when no procedure in the full list, including ones
            // completed by an earlier run, is Completed; an empty procedure list also throws,
            // since All is true for no elements.
            if (reportList.ManagerProcedures.All(x => CheckIsNotComplited(x.Value)))
            {
                backgroundTasksInfo.AddTaskDetail("Все отчеты были пропущены или завершились с ошибкой");
                throw new BackgroundTasksAllSkippedException("Все отчеты были пропущены или завершились с ошибкой");
            }
            }
            finally
            {
                connection.Dispose();
            }
        }

        /// <summary>
        /// Same resumable loop as generation, but each step opens its own short-lived connection,
        /// and the status to reach is read from the task JSON.
        /// </summary>
        public void DoSendingReportToCreditorsViaEmail(BackgroundTasksInfo backgroundTasksInfo, CancellationToken ct)
        {
            var reportList = JsonConvert.DeserializeObject<GenerationReportAU>(backgroundTasksInfo.TaskOperationJson);

            // Only None entries are sent, so a resumed task skips procedures already Completed,
            // Skipped or in Error.
            var reportsToSend =
                reportList
                .ManagerProcedures
                .Where(x => x.Value.GenerationReportStatus == GenerationReportStatusType.None)
                .ToDictionary(x => x.Key, x => x.Value);
            backgroundTasksInfo.AddTaskDetail($"Запуск фоновой отправки отчетов АУ {reportsToSend.Count} процедур");

            foreach (var item in reportsToSend)
            {
                if (ct.IsCancellationRequested)
                {
                    break;
                }
                // Every procedure in the run is moved to the same target status,
                // AssignedReportStatus from the task JSON.
                SendingReportToCreditorsViaEmail(backgroundTasksInfo, item, reportList, reportList.AssignedReportStatus, ct);
            }

            if (ct.IsCancellationRequested)
            {
                return;
            }

            // Same all-failed rule as generation: nothing Completed across the whole list makes
            // the task fail.
            if (reportList.ManagerProcedures.All(x => CheckIsNotComplited(x.Value)))
            {
                backgroundTasksInfo.AddTaskDetail("Все отчеты были пропущены или завершились с ошибкой");
                throw new BackgroundTasksAllSkippedException("Все отчеты были пропущены или завершились с ошибкой");
            }
        }

        /// <summary>
        /// Processes one procedure through a fixed order of steps: ownership check, data
        /// collection, validation, settings, HTML template, ownership check, Word file, ownership
        /// check, Stored status. It leaves the entry Skipped, Missed, Completed or Error. If
        /// cancellation stops it between steps, the entry stays None; for example, a cancel after
        /// the Word file is written returns with None, and the finally block then saves nothing.
        /// </summary>
        private void GenerationReportAU(
            KeyValuePair<Guid, ManagerProcedureInfo> item,
            GenerationReportAU reportList,
            MassReportDAO massReportDAO,
            BackgroundTasksInfo backgroundTasksInfo,
            CancellationToken ct)
        {
            // The controller is created per procedure over the shared DAO and disposed when the
            // item ends, whatever the outcome.
            using (var operation = new GenerationReportAuPhysicalController(massReportDAO))
            {
                // Computed once per item from the clock; its EndDate is the period key for every
                // lookup and delete in this item.
                var currentQuarter = QuarterHelper.GetQuarterByDate(DateTime.Now);
                // Both are declared outside the try so SkipReport and the catch block can tell
                // whether data collection got far enough to name the debtor.
                Report.Информация_для_отчета_АУ reportInfo = null;
                GenerationReport generationReport = null;

                // Marks the procedure Skipped and deletes its BackgroundProcessing report for the current
                // quarter. reportInfo is set only after data collection, so an early skip writes
                // no detail line.
                void SkipReport()
                {
                    reportList.ManagerProcedures[item.Key].GenerationReportStatus = GenerationReportStatusType.Skipped;
                    DeleteByStatus(massReportDAO, item.Key, currentQuarter.EndDate, backgroundTasksInfo);

                    if (reportInfo != null)
                    {
                        backgroundTasksInfo
                            .AddTaskDetail(
                            "Отчёт по процедуре " +
                             reportInfo.Должник.Наименование
                             + ", " + DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(generationReport.ProcedureId))
                             + " не сгенерирован");
                    }

                    Logs<BackgroundRunnerController>.LogInfo("Пропустили генерацию отчёта АУ", ConsoleColor.Black);
                }

                try
                {
                    Logs<BackgroundRunnerController>.LogInfo("Начали генерировать отчёт АУ", ConsoleColor.Cyan);
                    Logs<BackgroundRunnerController>.LogInfo($"Идентификатор процедуры {item.Key}", ConsoleColor.Black);

                    if (ct.IsCancellationRequested)
                    {
                        return;
                    }

                    // The first ownership check comes before any data is collected, so a report
                    // that is already owned costs only a single lookup.
                    if (!CanTheTaskContinue(massReportDAO, item.Key, currentQuarter.EndDate))
                    {
                        SkipReport();
                        return;
                    }

                    generationReport = operation.PreparePersonalReportData(item.Key);

                    // A null result or a null model means there is nothing to report; the entry is
                    // marked Missed rather than Error and does not count toward success.
                    if (generationReport?.ReportModel == null)
                    {
                        reportList.ManagerProcedures[item.Key].GenerationReportStatus = GenerationReportStatusType.Missed;
                        DeleteByStatus(massReportDAO, item.Key, currentQuarter.EndDate, backgroundTasksInfo);
                        return;
                    }

                    // The model is cast to the personal report type; any other model type throws
                    // here and the item ends in Error through the catch.
                    reportInfo = (Report.Информация_для_отчета_АУ)generationReport.ReportModel;

                    backgroundTasksInfo
                        .AddTaskDetail(
                        "Собрали данные по процедуре " +
                            reportInfo.Должник.Наименование
                            + ", " + DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(generationReport.ProcedureId)));

                    Logs<BackgroundRunnerController>.LogInfo(
                     "Процедура "
                     + DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(generationReport.ProcedureId))
                     + ", " + reportInfo.Должник.Наименование, ConsoleColor.Black);

                    // Validation needs the procedure row for its settings, so it runs only when
                    // the row is found.
                    var manProcRow = ManagerProcedureBO.GetByManProcId(generationReport.ManProcId).ManagerProcedure.FirstOrDefault();

                    if (manProcRow != null)
                    {
                        // The validation result is only written as a detail line and a log entry;
                        // failing it does not stop generation.
                        ValidationReport();
                    }

                    void ValidationReport()
                    {
                        var managerReportSettings = Report.Helpers.ManagerReportSettingHelper.GetManagerReportSettings(manProcRow);

                        var validationModel = ValidationReportController.GetValidationReportModel(reportInfo, managerReportSettings);

                        if (validationModel.UnverifiedData.Any())
                        {
                            backgroundTasksInfo.AddTaskDetail("Валидация данных отчёта: Валидация не пройдена");
                            Logs<BackgroundRunnerController>.LogWarn("Валидация данных отчета не пройдена");
                            return;
                        }

                        backgroundTasksInfo.AddTaskDetail("Валидация данных отчёта: OK");
                        Logs<BackgroundRunnerController>.LogInfo("Валидация данных отчета пройдена успешно", ConsoleColor.Black);
                    }

                    // Each cancellation return below leaves the entry at None, and the finally
                    // block does not save it, so a restart repeats the whole item.
                    if (ct.IsCancellationRequested)
                    {
                        return;
                    }

                    // Section settings and preview options come back as JSON strings. They are
                    // parsed into untyped objects so that they serialize as nested JSON inside
                    // generationReport, not as quoted strings.
                    string sectionSettings = operation.GetSectionSettings(item.Key);

                    if (ct.IsCancellationRequested)
                    {
                        return;
                    }

                    var reportPreviewOptions = operation.GetReportPreviewOptions(item.Key);

                    if (ct.IsCancellationRequested)
                    {
                        return;
                    }

                    generationReport.ManagerSign = operation.GetManagerSign(item.Key);
                    generationReport.SectionSettings = JsonConvert.DeserializeObject(sectionSettings);
                    generationReport.RenderConfig = JsonConvert.DeserializeObject(reportPreviewOptions);

                    if (ct.IsCancellationRequested)
                    {
                        return;
                    }

                    // The serialized report, including the signature and settings just attached,
                    // is the single input to the HTML template builder.
                    var serializeObject = JsonConvert.SerializeObject(generationReport);

                    var htmls = ManagerReportAU.ManagerReportAU.GetHtmlTemplate(serializeObject);

                    if (ct.IsCancellationRequested)
                    {
                        return;
                    }

                    // The mass report row is re-checked right before the Word file is produced,
                    // because another actor may have created or changed the report for this
                    // quarter while data was being collected; any status other than BackgroundProcessing
                    // or None aborts this item.
                    if (!CanTheTaskContinue(massReportDAO, item.Key, currentQuarter.EndDate))
                    {
                        SkipReport();
                        return;
                    }

                    backgroundTasksInfo.AddTaskDetail("Формирование отчёта в формате WORD");

                    // NeedToConfirm is false because no user is present to confirm during
                    // background generation.
                    var printParams = new PrintParams
                    {
                        Template = htmls,
                        ManProcId = item.Key,
                        NeedToConfirm = false
                    };

                    var generatedReportResult = operation.GenerateReport(printParams);
                    // GetFilePathDetailText returns an empty string when the path is empty or
                    // cannot be parsed, so such a file adds a blank detail line.
                    backgroundTasksInfo.AddTaskDetail(GetFilePathDetailText(generatedReportResult));

                    if (ct.IsCancellationRequested)
                    {
                        return;
                    }

                    // Checked again after the file is written and before the status update, so a
                    // report taken over during generation is not overwritten with Stored.
                    if (!CanTheTaskContinue(massReportDAO, item.Key, currentQuarter.EndDate))
                    {
                        SkipReport();
                        return;
                    }

                    backgroundTasksInfo.AddTaskDetail("Обновление статуса отчета в БД: «На редактировании»");
                    // The report is stored with the task author's id; the detail text above
                    // describes this Stored state as being under editing.
                    operation.CatchAction(generationReport, ReportStatus.Stored, backgroundTasksInfo.AuthorId);

                    // The entry is marked Completed only after CatchAction returns, so a failure
                    // while storing leaves it in Error.
                    reportList.ManagerProcedures[item.Key].GenerationReportStatus = GenerationReportStatusType.Completed;

                    backgroundTasksInfo
                        .AddTaskDetail("Отчёт по процедуре " +
                            reportInfo.Должник.Наименование
                            + ", " + DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(generationReport.ProcedureId))
                            + " успешно сгенерирован");

                    Logs<BackgroundRunnerController>.LogInfo(
                     "Отчёт успешно сгенерирован", ConsoleColor.Black);
                }
                catch (Exception ex)
                {
                    // Any failure, including one in a status check or in the Word generation, ends
                    // here, and the BackgroundProcessing row for the quarter is removed below.
                    reportList.ManagerProcedures[item.Key].GenerationReportStatus = GenerationReportStatusType.Error;

                    // A debtor name is available only after data collection, so earlier failures
                    // write only the log entry.
                    if (reportInfo != null)
                    {
                        backgroundTasksInfo
                            .AddTaskDetail("Отчёт по процедуре " +
                                reportInfo.Должник.Наименование
                                + ", " + DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(generationReport.ProcedureId))
                                + " не сгенерирован");
                    }

                    Logs<BackgroundRunnerController>.LogError("Произошла ошибка при обработке процедуры", ex);

                    DeleteByStatus(massReportDAO, item.Key, currentQuarter.EndDate, backgroundTasksInfo);
                }
                finally
                {
                    // The JSON is persisted after every procedure unless cancellation interrupted
                    // it; a cancelled item is saved only if it already reached Completed, so a
                    // restart can pick up the remaining None entries without recording a
                    // half-done state.
                    if (!ct.IsCancellationRequested || reportList.ManagerProcedures[item.Key].GenerationReportStatus == GenerationReportStatusType.Completed)
                    {
                        backgroundTasksInfo.TaskOperationJson = JsonConvert.SerializeObject(reportList);
                        backgroundTasksInfo.TaskDateLastUpdate = DateTime.Now;
                        BackgroundTasksDAO.UpdateTaskOperationJsonAndUpdateDate(backgroundTasksInfo);

                        Logs<BackgroundRunnerController>.LogInfo("Закончили генерировать отчёт АУ", ConsoleColor.Black);

                        UpdateView(backgroundTasksInfo);
                    }
                }
            }
        }

        /// <summary>
        /// Moves one procedure's existing quarterly report to the target status through
        /// MassReportController. A report that does not reach the target is recorded as Skipped, a
        /// successful move is saved and marked Completed, and any exception becomes Error. The
        /// background mark is cleared in each of these cases.
        /// </summary>
        private void SendingReportToCreditorsViaEmail(
            BackgroundTasksInfo backgroundTasksInfo,
            KeyValuePair<Guid, ManagerProcedureInfo> item,
            GenerationReportAU reportList,
            ReportStatus targetStatus,
            CancellationToken ct)
        {
            var currentQuarter = QuarterHelper.GetQuarterByDate(DateTime.Now);
            OBVEVO.Domain.MassReport.Report reportInfo = null;

            try
            {
                Logs<BackgroundRunnerController>.LogInfo("Начали отправку кредиторам на электронную почту", ConsoleColor.Cyan);
                Logs<BackgroundRunnerController>.LogInfo($"Идентификатор процедуры {item.Key}", ConsoleColor.Black);

                if (ct.IsCancellationRequested)
                {
                    return;
                }

                // A separate connection is used just for the lookup and is closed before the
                // status change starts.
                using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
                {
                    reportInfo = MassReportDAO.GetByCustomKey(conn, item.Key, currentQuarter.EndDate);
                }
                // When no report row exists, reportInfo is null, so this line throws and the entry
                // ends in Error without a detail line.
                backgroundTasksInfo.AddTaskDetail($"Отправка отчета кредиторам по процедуре {reportInfo.DebtorName}, "
                    + DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(reportInfo.ProcedureId)));

                // The task's AddTaskDetail is passed as a callback so the status change can write
                // its own progress lines, and the token lets it stop early.
                MassReportController.ChangeStatus(reportInfo, targetStatus, backgroundTasksInfo.AddTaskDetail, ct);

                if (ct.IsCancellationRequested)
                {
                    return;
                }

                // ChangeStatus reports success only through reportInfo.Status; any status other
                // than the target, for example an unchanged one, is treated as a skip rather than
                // an error.
                if (reportInfo.Status != targetStatus)
                {
                    ClearBackgroundMark(backgroundTasksInfo, item.Key, currentQuarter.EndDate);

                    reportList.ManagerProcedures[item.Key].GenerationReportStatus = GenerationReportStatusType.Skipped;

                    backgroundTasksInfo
                        .AddTaskDetail($"Отчёт по процедуре {reportInfo.DebtorName}, "
                        + $"{DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(reportInfo.ProcedureId))} не отправлен");

                    Logs<BackgroundRunnerController>.LogInfo("Статус отчета не изменился, пропускаем", ConsoleColor.Black);

                    return;
                }

                if (ct.IsCancellationRequested)
                {
                    return;
                }

                backgroundTasksInfo.AddTaskDetail("Обновление статуса отчета в БД: «Отправлен кредиторам»");
                // The new status is saved through a separate connection before the entry is marked
                // Completed, so a save failure leaves it in Error.
                CreateOrUpdate(reportInfo, backgroundTasksInfo.AuthorId);
                reportList.ManagerProcedures[item.Key].GenerationReportStatus = GenerationReportStatusType.Completed;

                Logs<BackgroundRunnerController>.LogInfo(
                 "Отчёт успешно отправлен кредиторам", ConsoleColor.Black);
            }
            catch (Exception ex)
            {
                reportList.ManagerProcedures[item.Key].GenerationReportStatus = GenerationReportStatusType.Error;

                if (reportInfo != null)
                {
                    backgroundTasksInfo
                        .AddTaskDetail($"Отчёт по процедуре {reportInfo.DebtorName}, "
                        + $"{DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(reportInfo.ProcedureId))} не отправлен");
                }

                Logs<BackgroundRunnerController>.LogError("Произошла ошибка при изменении статуса отчета", ex);

                // The mark is cleared on its own connection, so the failure that led here does not
                // affect this step.
                ClearBackgroundMark(backgroundTasksInfo, item.Key, currentQuarter.EndDate);
            }
            finally
            {
                // The same rule as in generation: a cancelled item is saved only if it already
                // reached Completed, and the background mark is cleared after saving.
                if (!ct.IsCancellationRequested || reportList.ManagerProcedures[item.Key].GenerationReportStatus == GenerationReportStatusType.Completed)
                {
                    backgroundTasksInfo.TaskOperationJson = JsonConvert.SerializeObject(reportList);
                    backgroundTasksInfo.TaskDateLastUpdate = DateTime.Now;
                    BackgroundTasksDAO.UpdateTaskOperationJsonAndUpdateDate(backgroundTasksInfo);

                    Logs<BackgroundRunnerController>.LogInfo("Закончили отправку кредиторам", ConsoleColor.Black);

                    ClearBackgroundMark(backgroundTasksInfo, item.Key, currentQuarter.EndDate);
                }
            }
        }

        /// <summary>
        /// Builds a short detail line from the file name and only its immediate folder name; for
        /// example, Reports\Q1\a.docx gives a.docx in Q1.
        /// </summary>
        private static string GetFilePathDetailText(string filePath)
        {
            try
            {
                // A null or empty path gives an empty string rather than a detail line naming no
                // file.
                if (String.IsNullOrEmpty(filePath))
                {
                    return String.Empty;
                }

                return "Сохранение отчёта " + Path.GetFileName(filePath)
                    + " в папке " + Path.GetFileName(Path.GetDirectoryName(filePath));
            }
            catch
            {
                return String.Empty;
            }
        }

        /// <summary>
        /// A procedure may be processed only when it has no report for the period yet, or its
        /// existing report is BackgroundProcessing or None; every other status means the report is already
        /// owned and must not be regenerated.
        /// </summary>
        private bool CanTheTaskContinue(MassReportDAO dao, Guid manProcId, DateTime periodEndDate)
        {
            // The lookup runs through the run's shared DAO and connection, so each check sees the
            // row as it is at that moment.
            var report = dao.GetByCustomKey(manProcId, periodEndDate);

            if (report == null)
            {
                return true;
            }

            return report.Status == ReportStatus.BackgroundProcessing || report.Status == ReportStatus.None;
        }

        /// <summary>
        /// Defaults to removing only BackgroundProcessing reports for the period, and notifies listeners
        /// afterwards.
        /// </summary>
        private void DeleteByStatus(
            MassReportDAO dao,
            Guid manProcId,
            DateTime periodEndDate,
            BackgroundTasksInfo info,
            ReportStatus reportStatus = ReportStatus.BackgroundProcessing)
        {
            // Deletes by status, so a report another actor has already moved to a different status
            // for the period is left untouched.
            dao.DeleteByStatus(manProcId, periodEndDate, reportStatus);
            UpdateView(info);
        }

        /// <summary>
        /// Clears the background-task mark on the quarter's report through its own connection, then
        /// notifies listeners.
        /// </summary>
        private void ClearBackgroundMark(BackgroundTasksInfo info, Guid manProcId, DateTime periodEndDate)
        {
            using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
            {
                MassReportDAO.ClearBackgroundTasksMark(conn, manProcId, periodEndDate);
                UpdateView(info);
            }
        }

        /// <summary>
        /// Writes the report with its new status on a fresh connection, with the task author
        /// recorded as the user.
        /// </summary>
        private static void CreateOrUpdate(OBVEVO.Domain.MassReport.Report reportInfo, Guid userId)
        {
            using (var conn = DbConnectionUtils.GetAndOpenConnectionByConfig())
            {
                var massReportDAO = new MassReportDAO(conn);
                massReportDAO.CreateOrUpdate(reportInfo, userId);
            }
        }

        /// <summary>
        /// Raises the view-refresh event only when a listener is attached.
        /// </summary>
        private void UpdateView(BackgroundTasksInfo info)
        {
            SendJsonEvent?.Invoke(BackgroundTasksPipeEventType.UpdateViewForNewData, info);
        }
    }
}
