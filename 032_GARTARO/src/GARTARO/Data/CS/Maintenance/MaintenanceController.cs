/*
 * Runs database maintenance as a background job behind a progress form and reports the outcome,
 * while the UI thread keeps pumping messages. StartMaintenance shows the form and starts a
 * BackgroundWorker. Its DoWork handler takes a lock file, then stops data transfer and background
 * threads. It may then compact and repair the database file through an external utility, archive
 * selected procedures, and export, zip and delete others, gathering error text in one
 * StringBuilder. Each step logs through LogMessage to the form and to a temp file, which is moved
 * into a monthly folder at the end. The completion handler shows the result and sends statistics,
 * and StartMaintenance restarts background threads once the worker is done.
 */
using System;
using System.Text;
using App.Procedures;
using System.ComponentModel;
using System.Windows.Forms;
using OBVEVO.Common;
using GARTARO.Data.CS.Maintenance.BO;
using System.IO;
using log4net;
using System.Collections.Concurrent;
using System.Diagnostics;
using System.Threading;
using Interop.Datamart;
using GARTARO.Data.CS.Maintenance.Forms;
using System.IO.Compression;
using DbRepair;

namespace GARTARO.Data.CS.Maintenance
{
    /// <summary>
    /// Данный класс предоставляет методы для выполнения и управления процессом оптимизации базы данных.
    /// </summary>
    public class MaintenanceController
    {
        #region Static members

        private static ILog log = LogManager.GetLogger(typeof(MaintenanceController));

        #endregion

        #region Private members

        /// <summary>
        /// Gives access to the connection and to the host's data transfer, background threads,
        /// procedure folders and export; each maintenance step goes through it.
        /// </summary>
        private readonly IMaintenanceBridge bridge;

        /// <summary>
        /// Holds repair-utility output lines between the process output event and the reader
        /// thread. It is non-null only during a run with redirected output, and
        /// StartMessageQueueBuilding refuses to start while it is set.
        /// </summary>
        private ConcurrentQueue<string> messageQueue;

        /// <summary>
        /// Loop flag for the reader thread. It is volatile because it is written on the thread that
        /// waits for the utility and read on the reader thread.
        /// </summary>
        private volatile bool isMessageQueueActive;

        private Guid? managerId;

        /// <summary>
        /// Writer for the temp log of the current run. LogMessage writes to it only while it is
        /// non-null, which is between its creation in the DoWork handler and that handler's finally
        /// block.
        /// </summary>
        private StreamWriter logWriter;

        /// <summary>
        /// Progress form for the current StartMaintenance call. LogMessage writes to it
        /// unconditionally, so it must be set whenever LogMessage runs. StartDbCompactUtil runs the
        /// utility without the reader thread, so it never reaches LogMessage.
        /// </summary>
        private MaintenanceForm waitForm;

        #endregion

        #region Public methods

        public MaintenanceController(IMaintenanceBridge bridge, Guid? managerId)
        {
            this.bridge = bridge;
            this.managerId = managerId;
        }

        /// <summary>
        /// Выполняет процесс оптимизации базы данных, используя переданные параметры.
        /// </summary>
        /// <param name="settings"></param>
        public void StartMaintenance(MaintenanceSettings settings)
        {
            // Disposed by the using block below; it runs the DoWork overload of
            // InitializeOptimization on a pool thread.
            BackgroundWorker backgroundWorker = new BackgroundWorker();

            // На серверном подключении мы не выполняем сжатие базы данных
            if (Common.IsNpgsqlConnection(bridge.Connection))
            {
                // Forcing the flag off skips DoCompactAccessDb entirely. compactExitCode then
                // stays 0, and the compact step counts as successful in the final result.
                settings.DoCompact = false;
            }

            //Выводим появляющеефся форму ожидания начала оптимизации
            try
            {
                // isCancellable lets the user try to close the form; the closing handler below
                // turns that into a cancellation request instead of an actual close.
                waitForm = new MaintenanceForm("Оптимизация базы данных", isCancellable: true);
                waitForm.StartPosition = FormStartPosition.CenterScreen;
                using (backgroundWorker)
                {
                    using (waitForm)
                    {
                        backgroundWorker.WorkerSupportsCancellation = true;
                        // The same method name is bound twice. The compiler picks the DoWork
                        // overload here and the RunWorkerCompleted overload on the next line, by
                        // delegate type.
                        backgroundWorker.DoWork += InitializeOptimization;
                        backgroundWorker.RunWorkerCompleted += InitializeOptimization;

                        // Show rather than ShowDialog, so this method keeps control and runs the
                        // message loop itself below.
                        waitForm.Show(settings.ParentForm);
                        waitForm.WriteLogLine("Запуск оптимизации базы данных..");

                        // Closing the form only requests cancellation. The worker checks
                        // CancellationPending between steps, the close control is turned off, and
                        // e.Cancel keeps the form open to show the remaining log until the worker
                        // finishes.
                        EventHandler<CancelEventArgs> waitOpenConnectionFormClosing = (o, e) =>
                        {
                            backgroundWorker?.CancelAsync();
                            LogMessage("Оптимизация базы данных будет отменена...");
                            waitForm.SetCloseEnabled(false);
                            e.Cancel = true;
                        };

                        waitForm.FormMaintenanceClosing += waitOpenConnectionFormClosing;

                        // The settings object travels to the DoWork handler as e.Argument; that
                        // handler reads its flags and procedure lists.
                        backgroundWorker.RunWorkerAsync(settings);

                        // Busy-waits on the UI thread. DoEvents pumps messages so the form
                        // repaints, accepts the close request, and lets the worker's completion
                        // notification, posted back to this thread, be handled.
                        while (backgroundWorker.IsBusy)
                        {
                            Application.DoEvents();
                        }

                        // Detached before Close so the handler's e.Cancel = true no longer applies
                        // to the close below.
                        waitForm.FormMaintenanceClosing -= waitOpenConnectionFormClosing;

                        backgroundWorker.DoWork -= InitializeOptimization;
                        backgroundWorker.RunWorkerCompleted -= InitializeOptimization;
                        waitForm.Close();
                    }
                }
            }
            finally
            {
                // Runs even if creating or showing the form throws. Clearing the field marks that
                // no form is available to LogMessage any more.
                waitForm?.Dispose();
                waitForm = null;
                // Background threads are restarted in every outcome: success, failure,
                // cancellation, or a lock that could not be taken, in which case they were never
                // stopped.
                bridge.StartBackgroundThreads();
            }
        }

        #endregion

        #region InitializeOptimization Tasks

        /// <summary>
        /// Carries the outcome of the DoWork handler to the completion handler through e.Result.
        /// LogFilePath starts as the temp log and is replaced by the monthly copy when that copy
        /// succeeds. CompactExitCode keeps the enum's default value unless the compact step ran.
        /// </summary>
        private class MaintenanceResult
        {
            public bool IsSuccess { get; set; }
            public string Message { get; set; }
            public Form ParentForm { get; set; }
            public string LogFilePath { get; set; }

            public CompactProcessExitCodes CompactExitCode { get; set; }
        }

        /// <summary>
        /// DoWork handler, running on a pool thread. Steps run in a fixed order: temp log, lock
        /// file, stop data transfer, stop background threads, compact, archive, export and delete,
        /// save date, set result. Cancellation is checked after each step from the thread stop
        /// onward and ends the run early. The finally block releases the lock, writes the closing
        /// log line, closes the temp log and tries to move it into the monthly folder.
        /// </summary>
        private void InitializeOptimization(object sender, DoWorkEventArgs e)
        {
            MaintenanceSettings settings = e.Argument as MaintenanceSettings;
            BackgroundWorker bw = sender as BackgroundWorker;
            // Without a worker, cancellation cannot be checked, so nothing runs and e.Result stays
            // unset; the completion handler then finds no result and returns.
            if (bw == null)
            {
                return;
            }

            MaintenanceResult res = new MaintenanceResult();
            // Set before any step so every early return still hands a result object on. When a
            // cancellation check sets e.Cancel, the completion handler returns on Cancelled before
            // reading Result.
            e.Result = res;

            #region Файлы логирования

            StringBuilder sbErrors = new StringBuilder();
            // The start time names both the monthly folder and the final log file, so a run that
            // spans midnight is filed under the day it started.
            DateTime dateStart = DateTime.Now;
            FileStream maintenanceFileLock = null;
            string maintenanceFileLockPath = null;
            string maintenanceLogFilePath = null;

            try
            {
                // Формируем файл лога оптимизации
                maintenanceLogFilePath = Path.Combine(Path.GetTempPath(), string.Format("{0}.txt", Guid.NewGuid()));
                // Recorded now so the result points at the temp log if the later move into the
                // monthly folder fails.
                res.LogFilePath = maintenanceLogFilePath;
                // From here on LogMessage writes each line to both the form and this file.
                logWriter = new StreamWriter(maintenanceLogFilePath);
                #endregion

                #region Установка блокировки

                // Определяем блокировку БД
                maintenanceFileLockPath = Path.Combine(OBVEVO.Common.Settings.Instance.AConnectedFMRoot, "maintenance.lock");
                LogMessage("  Создание файла блокировки maintenance.lock..");

                // Пытаемся поставить блокировку
                try
                {
                    // CreateFileLock opens the file with no sharing, so the create throws while
                    // another holder has it open. That failure is reported as maintenance running
                    // on another computer, and the run ends before anything is stopped.
                    maintenanceFileLock = CreateFileLock(maintenanceFileLockPath);
                    LogMessage("  ..Файла блокировки maintenance.lock успешно создан.");
                }
                catch (Exception ex)
                {
                    log.Error("Произошла ошибка при создании файла-блокировки \"оптимизации\" базы данных.", ex);
                    string exceptionMessage = "  Ошибка при создании файла maintenance.lock. " +
                                              "Текст ошибки: \"" + ex.Message + "\".";
                    LogMessage(exceptionMessage);
                    res.Message = "Оптимизация базы данных запущена на другом компьютере." +
                                  " Дождитесь её завершения и повторите оптимизацию базы данных снова.";
                    res.IsSuccess = false;
                    // Returning here still runs the finally block. IsSuccess is false and Message
                    // holds the text the completion handler shows.
                    return;
                }
                #endregion

                #region Закрытие обмена данных

                LogMessage("  Закрытие обмена данных..");
                // Data transfer and background threads are stopped before the database is touched.
                // StartMaintenance restarts the threads after the worker ends.
                bridge.StopDataTransfer();
                LogMessage("  ..Закрытие обмена данных прошло успешно.");
                #endregion

                #region Завершение фоновых потоков

                LogMessage("  Завершение фоновых потоков..");
                bridge.StopBackgroundThreads();
                LogMessage("  ..Завершение фоновых потоков прошло успешно.");
                #endregion

                // First cancellation point; anything stopped above stays stopped until
                // StartMaintenance restarts background threads.
                if (CheckForCancelled(bw, e))
                {
                    return;
                }

                #region Компакт и ремонт

                // Выполняем сжатие и восстановление базы данных
                int compactExitCode = DoCompactAccessDb(settings, bw, sbErrors, res);

                if (CheckForCancelled(bw, e))
                {
                    return;
                }
                #endregion

                #region Закрытие процедур
                // Receives bridge.Connection only after the compact step has closed and reopened
                // the database connection.
                MaintenanceBO maintenanceBO = new MaintenanceBO(bridge.Connection);

                // Архивирование процедур
                bool isSearrArchiveSuccess = CloseProceduresForArchive(settings, bw, maintenanceBO, sbErrors);
                if (CheckForCancelled(bw, e))
                {
                    return;
                }
                #endregion

                #region Экспорт и удаление процедур
                // Экспорт и удаление процедур
                bool isSearrDeleteAndExportSuccess = DeleteAndExportProcedures(settings, bw, maintenanceBO, sbErrors);
                if (CheckForCancelled(bw, e))
                {
                    return;
                }
                #endregion

                #region Запись даты оптимизации базы данных

                // Если нужно было сжимать базу данных, то записываем дату, 
                // если это выполнено успешно и закрытие, либо удаление процедур
                if ((settings.DoCompact && compactExitCode == 0) ||
                    (settings.IsCloseProcedure && isSearrArchiveSuccess) ||
                    (settings.IsDeleteProcedure && isSearrDeleteAndExportSuccess))
                {
                    // The date is saved when at least one requested step succeeded. For example,
                    // DoCompact on with exit code 0 saves it even if every archive failed. A
                    // failure to save is only logged and does not affect IsSuccess.
                    try
                    {
                        maintenanceBO.SaveLastOptimizationDate(DateTime.Now);
                    }
                    catch (Exception ex)
                    {
                        log.Error("Произошла ошибка при сохранении даты последней оптимизации базы данных.", ex);
                    }
                }
                #endregion

                #region Определяем результат оптимизации

                // Steps that were not requested report success (exit code 0, true), so only
                // requested steps can fail the run. For example, no compact, archiving with one
                // failed procedure and no deletion gives false, with Message "Архивирование
                // процедур завершилось с ошибками."
                res.IsSuccess = compactExitCode == 0 &&
                                isSearrArchiveSuccess &&
                                isSearrDeleteAndExportSuccess;
                // Message collects the texts of all failed steps in step order, separated by blank
                // lines.
                res.Message = sbErrors.ToString();
                #endregion
            }
            finally
            {
                #region Снимаем блокировку

                // Release errors are logged and swallowed so the logging and result handling below
                // still run.
                try
                {
                    FileUnlock(maintenanceFileLock, maintenanceFileLockPath);
                }
                catch (Exception ex)
                {
                    log.Error("Произошла ошибка при удалении файла-блокировки \"оптимизации\" базы данных.", ex);
                }
                #endregion

                #region Информирование о конце работы

                // CancellationPending stays true after a request even if the worker got past its
                // last check, so a request made during the final steps still logs as cancelled.
                if (bw.CancellationPending)
                {
                    LogMessage("..Оптимизация базы данных была отменена.");
                }
                else
                {
                    LogMessage("..Оптимизация базы данных завершена.");
                }
                #endregion

                #region Закрываем лог оптимизации

                // Closed before the copy below so the data is flushed and the file is not held
                // open. Setting the field to null stops LogMessage from writing to it.
                if (logWriter != null)
                {
                    logWriter.Close();
                    logWriter.Dispose();
                    logWriter = null;
                }
                #endregion

                #region Перегоняем лог в папку файлов

                // Null when the temp path was never built, for example when an exception came
                // before it.
                if (maintenanceLogFilePath != null)
                {
                    if (File.Exists(maintenanceLogFilePath))
                    {
                        try
                        {
                            // The file is named from the start time with pattern
                            // yyyy_MM_dd-HH_mm_ss, so a start at 14:07:09 ends in -14_07_09.txt.
                            // It goes into a yyyy_MM subfolder of the log folder under the
                            // connected files root.
                            string fileName = CreateMonthlyFolderLogFileName(dateStart);
                            string monthLogFolderPath = CreateMonthlyLogFolderPath(dateStart);

                            // CreateDirectory does nothing when the folder already exists, so each
                            // month's folder is made on first use.
                            Directory.CreateDirectory(monthLogFolderPath);

                            string realLogFilePath = Path.Combine(monthLogFolderPath, fileName);

                            // File.Copy does not overwrite. If a file of that name exists, the
                            // copy throws, the catch logs where the temp log remains, and
                            // res.LogFilePath keeps pointing at it. The temp file is deleted only
                            // after the copy and the path switch succeed.
                            File.Copy(maintenanceLogFilePath, realLogFilePath);
                            res.LogFilePath = realLogFilePath;
                            File.Delete(maintenanceLogFilePath);
                        }
                        catch (Exception ex)
                        {
                            string message = "Произошла ошибка при копировании лога оптимизации базы данных. " +
                                             "Лог можно найти по пути \"" + maintenanceLogFilePath + "\".";
                            log.Error(message, ex);
                        }
                    }
                }
                #endregion
            }
        }
        
        /// <summary>
        /// Sets e.Cancel so the completion handler sees Cancelled and returns early. Returns true
        /// so the caller leaves DoWork at once.
        /// </summary>
        private bool CheckForCancelled(BackgroundWorker bw, CancelEventArgs e)
        {
            if (bw.CancellationPending)
            {
                e.Cancel = true;
                return true;
            }

            return false;
        }

        /// <summary>
        /// Returns 0 when compacting is off. Otherwise it closes the bridge's connection, runs the
        /// utility with a checker tied to the worker's cancellation flag, and reopens the
        /// connection in finally, whether the run finished, was cancelled or threw.
        /// </summary>
        private int DoCompactAccessDb(
            MaintenanceSettings settings, 
            BackgroundWorker bw, 
            StringBuilder sbErrors, 
            MaintenanceResult initResult)
        {
            int compactExitCode = 0;

            if (settings.DoCompact)
            {
                try
                {
                    LogMessage("  Закрытие текущего подключения к базе данных..");
                    bridge.CloseDbConnection();
                    LogMessage("  ..Закрытие текущего подключения к базе данных прошло успешно.");
                    
                    LogMessage("  Сжатие и восстановление базы данных..");

                    Func<bool> needCancelationChecker = () => bw.CancellationPending;
                    // Passing true starts the utility with its output redirected and streamed into
                    // the log by the reader thread.
                    compactExitCode = DoAccessDbRepair(true, needCancelationChecker);
                    if (bw.CancellationPending)
                    {
                        // On cancellation the stored code is set to OK and no error text is added.
                        // The raw exit code is still returned, and the caller's next cancellation
                        // check ends the run.
                        initResult.CompactExitCode = CompactProcessExitCodes.OK;

                        return compactExitCode;
                    }

                    if (compactExitCode != 0)
                    {
                        // This is the first step to write to sbErrors, so the compact message
                        // always comes first.
                        sbErrors.Append(GetCompactExitMessage(compactExitCode));
                    }
                    
                    // Formats the whole builder. At this point it holds only the compact message,
                    // or nothing when the exit code is 0.
                    LogMessage(string.Format("  ..{0} (Код завершения процесса: {1}).", sbErrors, compactExitCode));

                    // Exit codes that are not members of CompactProcessExitCodes are stored as -1.
                    bool isExitedByCode = Enum.IsDefined(typeof(CompactProcessExitCodes), compactExitCode);
                    initResult.CompactExitCode = (CompactProcessExitCodes)(isExitedByCode ? compactExitCode : -1);
                }
                finally
                {
                    try
                    {
                        // Reopen failures are only logged; the later steps use the connection
                        // through MaintenanceBO.
                        bridge.OpenDbConnection();
                    }
                    catch (Exception ex)
                    {
                        log.Error("Произошла ошибка при открытии подключения к базе данных, после процедуры сжатия и восстановления.", ex);
                    }
                }
            }

            return compactExitCode;
        }

        /// <summary>
        /// Archives each listed procedure on its own: a failure is logged and flagged, and the loop
        /// moves on to the next one. Returns true when archiving is off or every attempted
        /// procedure succeeded.
        /// </summary>
        private bool CloseProceduresForArchive(
            MaintenanceSettings settings, 
            BackgroundWorker bw, 
            MaintenanceBO boMaintance, 
            StringBuilder sbErrors)
        {
            bool hadArchiveErrors = false;
            if (settings.IsCloseProcedure)
            {
                #region Закрытие процедур

                LogMessage("  Архивирование процедур..");

                foreach (Guid procedureId in settings.CloseProcedures)
                {
                    // Cancelling returns the status so far without adding text to sbErrors; the
                    // caller's cancellation check then ends the run.
                    if (bw.CancellationPending)
                    {
                        return !hadArchiveErrors;
                    }

                    // Stays null if GetProcedureInfo throws, and string.Format then renders the
                    // name as an empty string in the log lines.
                    DebtorProcedureItem procedure = null;
                    try
                    {
                        procedure = boMaintance.GetProcedureInfo(procedureId);
                        LogMessage(string.Format("    Архивирование процедуры \"{0}\"..", procedure));
                        boMaintance.CloseProcedure(procedureId);
                        LogMessage(string.Format("    ..Архивирование процедуры \"{0}\" успешно завершено.", procedure));
                    }
                    catch (Exception ex)
                    {
                        hadArchiveErrors = true;
                        log.Error(string.Format("Произошла ошибка при архивировании процедуры \"{0}\" " +
                                                   "во время оптимизации БД.", procedure), ex);
                        LogMessage(string.Format("    ..Архивирование процедуры \"{0}\" завершилось с ошибкой:", procedure));
                        LogMessage("    ->" + ex.Message);
                    }
                }

                // Logged even when some procedures failed; the failure is reported through
                // sbErrors below.
                LogMessage("  ..Закрытие процедур успешно завершено.");

                if (hadArchiveErrors)
                {
                    // Two line breaks separate this text from an earlier step's message.
                    if (sbErrors.Length > 0)
                    {
                        sbErrors.AppendLine().AppendLine();
                    }

                    sbErrors.Append("Архивирование процедур завершилось с ошибками.");
                }


                #endregion
            }

            return !hadArchiveErrors;
        }
        
        /// <summary>
        /// For each procedure listed for deletion: export it to an XML file in its folder, zip the
        /// whole folder into an archive beside it, delete the procedure from the database only if
        /// the archive exists, then delete the folder. An exception stops the work for that
        /// procedure only and flags the step as failed. An export that returns false is logged but
        /// leaves the flag unchanged.
        /// </summary>
        private bool DeleteAndExportProcedures(
            MaintenanceSettings settings, 
            BackgroundWorker bw, 
            MaintenanceBO boMaintance, 
            StringBuilder sbErrors)
        {
            bool hadExportErrors = false;
            if (settings.IsDeleteProcedure)
            {
                #region Экспорт процедур
                // Statistics are sent once per run of this step, before any procedure is
                // processed, even if the list is empty.
                SendStatistic(DMStatisticSections.MaintenanceDeleteProcedures);
                // Progress from the export is forwarded to the log; the percentage is dropped.
                Action<string, int> progressCallback = 
                    (message, percent) => ShowProgressReceipt(message, percent);

                LogMessage("  Экспорт и удаление процедур..");

                foreach (Guid procedureId in settings.DeletingProcedures)
                {
                    if (bw.CancellationPending)
                    {
                        return !hadExportErrors;
                    }

                    DebtorProcedureItem procedure = null;
                    // One timestamp names both the XML export and the ZIP archive of this
                    // procedure.
                    DateTime exportTime = DateTime.Now;
                    try
                    {
                        procedure = boMaintance.GetProcedureInfo(procedureId);

                        LogMessage(string.Format("    Экспорт процедуры \"{0}\"..", procedure));

                        string procedureFolderPath = bridge.GetProcedureFM(procedureId);
                        // Ensures the folder exists so the export file can be written even when
                        // the procedure had no files yet.
                        Directory.CreateDirectory(procedureFolderPath);
                        DirectoryInfo procedureFolderInfo = new DirectoryInfo(procedureFolderPath);

                        string exportFileName = CreateSearrExportFileName(procedure, exportTime);
                        string exportFilePath = Path.Combine(procedureFolderInfo.FullName, exportFileName);
                        // Removes an earlier export with the same name; names differ only once the
                        // second changes.
                        if (File.Exists(exportFilePath))
                        {
                            File.Delete(exportFilePath);
                        }
                        if (bridge.ExportProcedure(procedureId, exportFilePath, progressCallback))
                        {
                            LogMessage(string.Format("    ..экспорт процедуры \"{0}\" успешно завершён.", procedure));

                            // The archive goes into the parent folder, so it survives the folder
                            // deletion and is not zipped into itself.
                            DirectoryInfo ldiParentFolder = procedureFolderInfo.Parent;
                            // For example, a folder named P exported at 14:07:09 gives
                            // P_<yyyyMMdd>140709.zip before normalization.
                            string archiveFileName = procedureFolderInfo.Name + "_" +
                                                     exportTime.ToString("yyyyMMddHHmmss") + ".zip";

                            archiveFileName = Util.NormalizeFileName(archiveFileName);
                            string realArchivePath = Path.Combine(ldiParentFolder.FullName, archiveFileName);

                            LogMessage(string.Format("    Создание ZIP архива с файлами процедуры \"{0}\"..", procedure));
                            try
                            {
                                // With includeBaseDirectory false, entries are stored relative to
                                // the procedure folder, and the archive also contains the XML just
                                // exported. CreateFromDirectory throws if the archive file already
                                // exists.
                                ZipFile.CreateFromDirectory(
                                    procedureFolderInfo.FullName,
                                    realArchivePath,
                                    CompressionLevel.Optimal,
                                    false);

                                LogMessage(string.Format("    ..создание ZIP архива с файлами процедуры \"{0}\" успешно завершено.", procedure));
                            }
                            catch (Exception)
                            {
                                LogMessage(string.Format("    ..создание ZIP архива с файлами процедуры \"{0}\" завершилось с ошибкой.", procedure));
                                // Rethrown so the outer catch flags the step; the procedure is
                                // then neither deleted nor its folder removed.
                                throw;
                            }

                            // Deletion from the database depends on the archive being on disk.
                            if (File.Exists(realArchivePath))
                            {
                                LogMessage(string.Format("    Удаление процедуры \"{0}\"..", procedure));

                                try
                                {
                                    boMaintance.DeleteProcedure(procedureId);
                                    LogMessage(string.Format("    ..Удаление процедуры \"{0}\" успешно завершено.", procedure));
                                }
                                catch (Exception)
                                {
                                    LogMessage(string.Format("    ..удаление процедуры \"{0}\" завершилось с ошибкой.", procedure));
                                    // Rethrown before the folder is touched, so the files stay
                                    // when the procedure could not be deleted.
                                    throw;
                                }

                                LogMessage(string.Format("    Удаление папки процедуры \"{0}\"..", procedure));

                                try
                                {
                                    // Attributes are reset to Normal first because read-only files
                                    // make Directory.Delete fail.
                                    foreach (FileInfo fi in
                                    procedureFolderInfo.GetFiles("*", SearchOption.AllDirectories))
                                    {
                                        fi.Attributes = FileAttributes.Normal;
                                    }
                                    // Folder removal retries on IOException. A failure here, after
                                    // the procedure is already deleted from the database, still
                                    // flags the step.
                                    DeleteDirectory(procedureFolderInfo.FullName);
                                    LogMessage(string.Format("    ..удаление папки процедуры \"{0}\" успешно завершено.", procedure));
                                }
                                catch (Exception)
                                {
                                    LogMessage(string.Format("    ..удаление папки процедуры \"{0}\" завершилось с ошибкой.", procedure));
                                    throw;
                                }
                            }
                        }
                        else
                        {
                            LogMessage(string.Format("    ..экспорт процедуры \"{0}\" завершился с ошибкой.", procedure));
                        }
                    }
                    catch (Exception ex)
                    {
                        log.Error(string.Format("Произошла ошибка во время экспорта и удаления процедуры \"{0}\" в ходе оптимизации БД.", procedure), ex);
                        hadExportErrors = true;
                    }
                }

                LogMessage("  ..экспорт и удаление процедур завершено.");

                if (hadExportErrors)
                {
                    if (sbErrors.Length > 0)
                    {
                        sbErrors.AppendLine().AppendLine();
                    }

                    sbErrors.Append("Экспорт и удаление некоторых процедур завершился с ошибками.");
                }
                #endregion
            }

            return !hadExportErrors;
        }

        /// <summary>
        /// Builds DebtorName_ProcedureTypeName_yyyyMMddHHmmss.xml from normalized names with spaces
        /// turned into underscores. For example, debtor "A B" and type "C" exported at 14:07:09
        /// give A_B_C_&lt;yyyyMMdd&gt;140709.xml, if normalization leaves them unchanged.
        /// </summary>
        private string CreateSearrExportFileName(DebtorProcedureItem procedure, DateTime dateOfExport)
        {
            string correctDebtorFullname = Util.NormalizeFileName(procedure.DebtorName).Replace(' ', '_');
            string correctProcedureType = Util.NormalizeFileName(procedure.ProcedureTypeName).Replace(' ', '_');
            string exportTime = dateOfExport.ToString("yyyyMMddHHmmss");
            string result = correctDebtorFullname + "_" +
                            correctProcedureType + "_" +
                            exportTime + ".xml";
            return result;

        }

        /// <summary>
        /// Retries recursive deletion on IOException, such as a file briefly held open. With
        /// countTries 3 the loop runs for i = 0..3: up to four attempts, with 50 ms pauses after
        /// the first three failures, and the fourth failure is rethrown. Other exception types
        /// propagate at once.
        /// </summary>
        private void DeleteDirectory(string path)
        {
            int countTries = 3;

            for (int i = 0; i <= countTries; i++)
            {
                try
                {
                    Directory.Delete(path, true);
                    break;
                }
                catch (IOException)
                {
                    if (i >= countTries)
                    {
                        throw;
                    }

                    Thread.Sleep(50);
                }
            }
        }

        /// <summary>
        /// The date comes first as yyyy_MM_dd, and a time of 14:07:09 makes the name end in
        /// -14_07_09.txt.
        /// </summary>
        private string CreateMonthlyFolderLogFileName(DateTime dateCreation)
        {
            return string.Format("{0}.txt", dateCreation.ToString("yyyy_MM_dd-HH_mm_ss"));
        }

        /// <summary>
        /// One subfolder per month, named yyyy_MM, under a fixed log folder in the connected files
        /// root.
        /// </summary>
        private string CreateMonthlyLogFolderPath(DateTime dateCreation)
        {
            return Path.Combine(
                OBVEVO.Common.Settings.Instance.AConnectedFMRoot,
                "Журнал оптимизации базы данных",
                dateCreation.ToString("yyyy_MM"));
        }

        /// <summary>
        /// Writes to the form first, then to the temp log with a dd.MM.yyyy HH:mm:ss timestamp. It
        /// is called from the worker thread and from the output reader thread.
        /// ObjectDisposedException is ignored, so a writer closed elsewhere does not break the
        /// caller.
        /// </summary>
        private void LogMessage(string message)
        {
            waitForm.WriteLogLine(message);

            if (logWriter != null)
            {
                try
                {
                    logWriter.WriteLine("{0}    {1}", DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss"), message);
                }
                catch (ObjectDisposedException)
                { ;}
            }
        }

        /// <summary>
        /// RunWorkerCompleted handler, raised after DoWork ends. Exceptions from DoWork arrive as
        /// e.Error and are only logged, and cancelled runs end silently. Otherwise it sends
        /// statistics for the compact result, then either confirms success or shows the collected
        /// errors with an offer to open the log.
        /// </summary>
        private void InitializeOptimization(object sender, RunWorkerCompletedEventArgs e)
        {

            #region Базовые проверки
            // Reading e.Result when Error or Cancelled is set would throw, so both are checked
            // first.
            if (e.Error != null)
            {
                log.Error("Произошла непредвиденная ошибка в ходе оптимизации БД", e.Error);
                return;
            }

            if (e.Cancelled)
            {
                return;
            }

            BackgroundWorker worker = sender as BackgroundWorker;
            if (worker == null && worker.CancellationPending)
            {
                return;
            }

            MaintenanceResult initResult = e.Result as MaintenanceResult;
            if (initResult == null)
            {
                return;
            }
            #endregion

            // Sent on success and failure alike; CompactExitCode holds its default value when
            // compacting did not run.
            SendSearrImportExportStatistic(initResult.CompactExitCode);

            if (initResult.IsSuccess)
            {
                // After success, the next run is scheduled one month ahead and the maintenance
                // check is turned back on.
                Alert.Info(initResult.ParentForm, "Оптимизация базы данных успешно завершена.");

                // Ставим следующую дату оптимизации
                OBVEVO.Common.Settings.Instance.NextMaintenanceRunDate = DateTime.Now.AddMonths(1);
                //Снимаем игнорирование проверки оптимизации базы данных
                OBVEVO.Common.Settings.Instance.IgnoreMaintenanceCheck = false;
            }
            else
            {
                StringBuilder sb = new StringBuilder();
                // The collected step errors come first, then a blank line and the question.
                sb.AppendLine(initResult.Message).AppendLine();
                sb.Append("Открыть файл журнала оптимизации базы данных?");

                //Требуется для того, чтобы при программном открытии файла лога, оптимизация не запускалась заново
                OBVEVO.Common.Settings.Instance.IgnoreMaintenanceCheck = true;
                // The ignore flag set just above stays set until a later successful run clears it.
                if (Alert.YesNoWarning(initResult.ParentForm, sb.ToString()))
                {
                    // Explorer's /select switch opens the containing folder with the log file
                    // highlighted; the second call opens the file itself with its associated
                    // program. Each failure is only logged.
                    RunFileForOptimization("explorer.exe", string.Format("/select,\"{0}\"", initResult.LogFilePath), "Произошла ошибка при открытии папки журнала оптимизации.");
                    RunFileForOptimization(initResult.LogFilePath, null, "Произошла ошибка при открытии файла журнала оптимизации.");
                }
            }
        }

        /// <summary>
        /// With arguments, the file is started with them; otherwise Process.Start(fileName) opens
        /// it on its own. Errors are logged with errorMessage when given, else with the exception's
        /// message, and are never shown to the user.
        /// </summary>
        private void RunFileForOptimization(string fileName, 
                                            string arguments = null, 
                                            string errorMessage = null)
        {
            try
            {
                if (!string.IsNullOrEmpty(arguments))
                {
                    System.Diagnostics.Process.Start(fileName, arguments);
                }
                else
                {
                    System.Diagnostics.Process.Start(fileName);
                }
            }
            catch (Exception ex)
            {
                log.Error(string.IsNullOrEmpty(errorMessage) ? ex.Message : errorMessage, ex);
            }
        }
        
        /// <summary>
        /// File.Create with these arguments opens the file with no sharing, so a second opener
        /// fails while this stream is open. DeleteOnClose removes the file when the handle closes,
        /// including when the process ends. The Hidden attribute keeps it out of normal folder
        /// views.
        /// </summary>
        private FileStream CreateFileLock(string lockFilePath)
        {
            FileStream retFileStream = File.Create(lockFilePath, 1024, FileOptions.DeleteOnClose);
            File.SetAttributes(lockFilePath, FileAttributes.Hidden);

            return retFileStream;
        }

        /// <summary>
        /// Снимает блокировку оптимизации базы данных.
        /// </summary>
        private void FileUnlock(FileStream fileLock, string lockFilePath)
        {
            // Closing a stream opened with DeleteOnClose already removes the file.
            if (fileLock != null)
            {
                fileLock.Close();
                fileLock.Dispose();
            }

            // File.Exists is false for a null path, so this is skipped when the lock path was
            // never built. When the lock was not taken, the file belongs to another holder, and a
            // failing delete is caught and logged by the caller.
            if (File.Exists(lockFilePath))
            {
                File.Delete(lockFilePath);
            }
        }

        /// <summary>
        /// Turns the utility's exit code into user text. Zero gives a success line; any other code
        /// gives a heading plus one advice line chosen by its CompactProcessExitCodes member. A
        /// code with no matching case falls to default, which prints the enum value.
        /// </summary>
        private string GetCompactExitMessage(int compactExitCode)
        {
            CompactProcessExitCodes procCode = (CompactProcessExitCodes) compactExitCode;

            if (compactExitCode == 0)
            {
                return "Сжатие и восстановление базы данных прошло успешно.";
            }

             StringBuilder sb = new StringBuilder();
            sb.AppendLine("Сжатие и восстановление базы данных завершилось с ошибкой.");

            switch (procCode)
            {
                case CompactProcessExitCodes.ClosedByLock:
                    sb.Append("Для решения проблем с ошибкой, нужно чтобы все пользователи закрыли Помощник Арбитражного Управляющего.");
                    break;

                case CompactProcessExitCodes.Unknown:
                case CompactProcessExitCodes.FailByCompactError:
                case CompactProcessExitCodes.FailByError:
                    sb.Append("Для решения проблем с ошибкой, нужно обратиться в службу технической поддержки.");
                    break;

                case CompactProcessExitCodes.FailByUser:
                    sb.Append("Для решения проблем с ошибкой, выполнить рекомендацию из последнего сообщения утилиты восстановления базы данных.");
                    break;

                case CompactProcessExitCodes.FailDbFileNotFound:
                    sb.AppendLine("Файл базы данных не найден по пути:");
                    // Shows the configured database path that was passed to the utility.
                    sb.AppendFormat("'{0}'.", OBVEVO.Common.Settings.Instance.AConnectedDBPath);
                    break;

                case CompactProcessExitCodes.FailDbFileIsUsing:
                    sb.Append("База данных открыта в другой программе. Для выполнения оптимизации базы данных требуется, ");
                    sb.AppendLine("чтобы все пользователи закрыли программу Помощник Арбитражного Управляющего.");
                    break;

                case CompactProcessExitCodes.FailNotEnoughDiskSpace:
                    sb.Append("Недостаточно места на системном диске либо диске, где находится файл базы данных ");
                    sb.Append("программы Помощник Арбитражного Управляющего.");
                    break;

                case CompactProcessExitCodes.FailSupportOnlyJet4:
                    sb.Append("Путь до базы данных задан неверно, либо версия ядра базы данных не JET 4.0. ");
                    sb.Append("Обратитесь в службу технической поддержки.");
                    break;

                case CompactProcessExitCodes.FailSchemaVersionNotSupported:
                    sb.Append("Восстановление баз данных с помощью утилиты восстановления баз данных LORDATEC стало доступно с версии 3.210.0. ");
                    sb.AppendFormat("Текущая версия базы данных {0} не поддерживается. ", "6.400.3");
                    sb.Append("Для восстановления базы данных обратитесь в тех. поддержку.");
                    break;

                case CompactProcessExitCodes.FailSchemaNotEqualToEtalon:
                    sb.Append("Схема базы данных не соответствует эталону. Обратитесь в тех. поддержку, для восстановления базы.");
                    break;

                case CompactProcessExitCodes.FailBackupCreation:
                    sb.Append(
                        "Не удаётся создать резервную копию базы данных, поскольку по указанному пути для резервной копии " +
                        "уже есть файл. Укажите другой путь и повторите попытку.");
                    break;

                default:
                    sb.AppendFormat("Необработанный код ошибки: {0}. Обратитесь в тех. поддержку.", procCode);
                    break;
            }

            return sb.ToString();
        }
        #endregion
        
        #region Compact and Repair db

        /// <summary>
        /// Runs the repair utility outside of maintenance. It refuses on a server connection,
        /// closes all connections through the bridge, starts the utility with its window and waits
        /// until it exits. A missing executable is reported separately from other errors; the exit
        /// code is only logged.
        /// </summary>
        public void StartDbCompactUtil()
        {
            // The most recently opened form owns any message box shown here.
            IWin32Window parentForm = Application.OpenForms[Application.OpenForms.Count - 1];

            if (Common.IsNpgsqlConnection(bridge.Connection))
            {
                string message = "Помощник арбитражного управляющего поддерживает только сжатие баз данных MS Access, " +
                                 "для сжатия других баз данных обратитесь к системному администратору.";
                Alert.Warning(parentForm, message);
                return;
            }

            bridge.CloseAllConnections();

            // False means the utility gets a window, its output is not redirected and the extra
            // flag is not added.
            bool showingWindow = false;
            try
            {
                int code = DoAccessDbRepair(showingWindow);
                log.DebugFormat("DbRepair util finished with error code {0}.", code);
            }
            catch (FileNotFoundException)
            {
                Alert.Warning(parentForm, "Не найден файл утилиты восстановления базы данных");
            }
            catch (Exception ex)
            {
                Alert.Error(parentForm, "Произошла ошибка при запуске утилиты восстановления базы данных.", ex);
            }
        }

        /// <summary>
        /// Starts the repair utility from the application folder with a backup path and the
        /// connected database path, and waits while polling the cancellation checker. Returns the
        /// utility's exit code, or throws FileNotFoundException when the executable is missing.
        /// With showingWindow true, output lines are queued and written to the log by a reader
        /// thread during the run.
        /// </summary>
        private int DoAccessDbRepair(
            bool showingWindow, 
            Func<bool> needCancelationChecker = null)
        {
            if (needCancelationChecker == null)
            {
                // A checker that never asks for cancellation keeps the wait loop below uniform.
                needCancelationChecker = () => false;
            }

            string backupFilePath = CreateBackupFilePath();
            string originalDbPath = OBVEVO.Common.Settings.Instance.AConnectedDBPath;

            string procAssemblyLoc = AppDomain.CurrentDomain.BaseDirectory;
            log.DebugFormat("Maintenance process folder: {0}", procAssemblyLoc);
            string repairUtilityPath = Path.Combine(procAssemblyLoc, "AMAssistantDbRepairTools.exe");

            ProcessStartInfo psi = new ProcessStartInfo();
            psi.WorkingDirectory = procAssemblyLoc;
            psi.FileName = repairUtilityPath;

            StringBuilder argsBuilder = new StringBuilder();

            // Each argument is quoted as a whole, so paths with spaces reach the utility as one
            // argument.
            argsBuilder.AppendFormat("\"--backuppath={0}\"", backupFilePath);
            argsBuilder.AppendFormat(" \"--dbpath={0}\"", originalDbPath);
            if (showingWindow)
            {
                argsBuilder.Append(" --quite");
            }
            psi.Arguments = argsBuilder.ToString();

            // UseShellExecute must be false for stream redirection. Standard input is always
            // redirected so a cancel request can be written to it.
            psi.UseShellExecute = false;
            psi.CreateNoWindow = showingWindow;
            psi.LoadUserProfile = true;
            psi.RedirectStandardOutput = showingWindow;
            psi.RedirectStandardInput = true;

            Process repairUtilProcess;
            // Existence is checked before Process.Start, so a missing utility becomes
            // FileNotFoundException, which StartDbCompactUtil reports with its own message.
            if (System.IO.File.Exists(repairUtilityPath))
            {
                repairUtilProcess = null;

                if (showingWindow)
                {
                    // Queue and flag are set before the reader thread starts; with the flag still
                    // false, its loop would end at once.
                    StartMessageQueueBuilding();

                    Thread thread = new Thread(BackgroundThreadAction);
                    // A background thread cannot keep the application alive if the join below is
                    // never reached.
                    thread.IsBackground = true;
                    thread.Start();

                    repairUtilProcess = Process.Start(psi);
                    // Asynchronous reading raises OutputDataReceived for each line on a pool
                    // thread. The handler only enqueues; the reader thread writes to the log.
                    repairUtilProcess.BeginOutputReadLine();
                    repairUtilProcess.OutputDataReceived += RepairUtilProcess_DataReceived;

                    WaitAndStopProcess(repairUtilProcess, needCancelationChecker);

                    // Lowering the flag ends the reader loop, and Join waits for it, so the reader
                    // writes no log line after this method returns.
                    StopMessageQueueBuilding();
                    thread.Join();
                }
                else
                {
                    repairUtilProcess = Process.Start(psi);
                    WaitAndStopProcess(repairUtilProcess, needCancelationChecker);
                }

                // Reset so the next run can create a fresh queue; output events that still arrive
                // are dropped by the null-conditional enqueue.
                messageQueue = null;

                // ExitCode is read after WaitAndStopProcess, which returns once the process has
                // exited or an error was logged.
                return repairUtilProcess.ExitCode;
            }

            throw new FileNotFoundException("Не найден файл утилиты восстановления базы данных");
        }

        /// <summary>
        /// Polls the process every 200 ms. The first time the checker reports cancellation, a
        /// cancel request is sent, and the loop keeps waiting for exit; needCancel keeps the
        /// request from being repeated. Errors while reading process state are logged and end the
        /// wait.
        /// </summary>
        private void WaitAndStopProcess(
            Process process, 
            Func<bool> needCancelationChecker)
        {
            bool needCancel = false;
            try
            {
                while (!process.HasExited)
                {
                    if (!needCancel && needCancelationChecker())
                    {
                        // If the process ended during the cancel request, the loop is left at once
                        // instead of waiting another interval.
                        ForceReturnCancelResult(process);
                        needCancel = true;
                        if (process.HasExited)
                        {
                            break;
                        }
                    }

                    process.WaitForExit(200);
                }
            }
            catch (Exception ex)
            {
                log.Error("Произошла ошибка при получении сведений о состоянии процесса утилиты " +
                             "восстановления базы данных. Скорее всего процесс был завершён.", ex);
            }
        }

        /// <summary>
        /// Escalates in stages. It writes "cancel" to standard input and closes it so the utility
        /// sees end of input, then waits 400 ms. It kills leftover JETCOMP processes started from
        /// this folder and waits another 400 ms. If the utility is still running, it asks the main
        /// window to close.
        /// </summary>
        private void ForceReturnCancelResult(Process process)
        {
            // Посылаем запрос на отмену
            try
            {
                process.StandardInput.Write("cancel");
                process.StandardInput.Flush();
                process.StandardInput.Close();

                process.WaitForExit(400);
                TryForceCloseCompactProcess();

                process.WaitForExit(400);
                if (!process.HasExited)
                {
                    process.CloseMainWindow();
                }
            }
            catch (Exception ex)
            {
                log.Error("Произошла ошибка при попытке закрыть процесс.", ex);
            }
        }

        /// <summary>
        /// Kills running JETCOMP processes whose executable sits in the application folder and
        /// leaves others with that name alone. Failures to list processes, or to inspect or kill
        /// one, are logged and skipped per process.
        /// </summary>
        private void TryForceCloseCompactProcess()
        {
            Process[] compactProcesses = null;
            try
            {
                compactProcesses = Process.GetProcessesByName("JETCOMP");
            }
            catch (Exception ex)
            {
                log.Error("Произошла ошибка при поиске не закрытых процессов утилиты " +
                             "сжатия и восстановления БД.", ex);
            }

            if (compactProcesses != null)
            {
                foreach (Process jetComp in compactProcesses)
                {
                    try
                    {
                        if (jetComp.HasExited)
                        {
                            continue;
                        }

                        // Проверяем, что это процесс, вызванный нашим процессом.
                        ProcessModule moduleInfo = jetComp.MainModule;
                        string moduleFolderName = Path.GetDirectoryName(moduleInfo.FileName);

                        // Trailing separators are trimmed so the base directory matches
                        // GetDirectoryName: a base directory ending in \App\ becomes ...\App, the
                        // same as the folder of ...\App\JETCOMP.exe. The comparison is exact and
                        // case-sensitive.
                        string currentDir = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar);

                        if (moduleInfo.ModuleName == "JETCOMP.exe" &&
                            moduleFolderName == currentDir)
                        {
                            jetComp.Kill();
                        }
                    }
                    catch (Exception ex)
                    {
                        log.Error("Произошла ошибка при принудительном закрытии процесса " +
                                     "утилиты сжатия и восстановления БД.", ex);
                    }
                }
            }
        }

        /// <summary>
        /// Runs on the thread that reads the process output and only enqueues, leaving the logging
        /// to the reader thread. Once the run is over the queue is null and lines are dropped.
        /// </summary>
        private void RepairUtilProcess_DataReceived(
            object sender,
            DataReceivedEventArgs e)
        {
            messageQueue?.Enqueue(e.Data);
        }

        /// <summary>
        /// Throws if a queue already exists, so two redirected runs cannot share one queue;
        /// DoAccessDbRepair clears the field after each run.
        /// </summary>
        private void StartMessageQueueBuilding()
        {
            if (messageQueue != null)
            {
                throw new InvalidOperationException("Очередь сообщений была создана ранее.");
            }

            messageQueue = new ConcurrentQueue<string>();
            isMessageQueueActive = true;
        }

        /// <summary>
        /// Only lowers the flag; the reader thread sees it on its next loop pass.
        /// </summary>
        private void StopMessageQueueBuilding()
        {
            isMessageQueueActive = false;
        }

        /// <summary>
        /// Reader loop: takes one queued line at a time and logs it with a "  &gt; " prefix,
        /// sleeping 100 ms when the queue is empty, until StopMessageQueueBuilding lowers the flag.
        /// </summary>
        private void BackgroundThreadAction()
        {
            while (isMessageQueueActive)
            {
                string message = null;
                if (messageQueue.TryDequeue(out message))
                {
                    LogMessage(string.Format("  > {0}", message));
                }
                else
                {
                    Thread.Sleep(100);
                }
            }
        }

        /// <summary>
        /// Backups go into a fixed folder under the connected files root with a per-second
        /// timestamp, so a time of 14:07:09 gives a name ending in _14-07-09.mdb.
        /// </summary>
        private string CreateBackupFilePath()
        {
            string backupFolderPath = Path.Combine(
                OBVEVO.Common.Settings.Instance.AConnectedFMRoot,
                "Резервные копии");
            string backupFileName = string.Format("ama_{0}.mdb", DateTime.Now.ToString("yyyy-MM-dd_HH-mm-ss"));

            return Path.Combine(backupFolderPath, backupFileName);
        }

        /// <summary>
        /// Export progress callback: logs non-empty messages with a six-space indent and ignores
        /// the percentage.
        /// </summary>
        private void ShowProgressReceipt(string message, int percent)
        {
            if (!string.IsNullOrEmpty(message))
            {
                LogMessage("      " + message);
            }
        }

        #endregion

        #region Statistic methods
        /// <summary>
        /// Maps the stored compact result to a statistics section. Members without a case here,
        /// such as FailSupportOnlyJet4 and FailSchemaVersionNotSupported, and any other value send
        /// nothing.
        /// </summary>
        private void SendSearrImportExportStatistic(CompactProcessExitCodes statCode)
        {
            switch (statCode)
            {
                case CompactProcessExitCodes.Unknown:
                {
                    SendStatistic(DMStatisticSections.MaintenanceCompactResultUnknown);
                    break;
                }
                case CompactProcessExitCodes.OK:
                {
                    SendStatistic(DMStatisticSections.MaintenanceCompactResultOK);
                    break;
                }
                case CompactProcessExitCodes.FailByUser:
                {
                    SendStatistic(DMStatisticSections.MaintenanceCompactResultFailByUser);
                    break;
                }
                case CompactProcessExitCodes.FailByCompactError:
                {
                    SendStatistic(DMStatisticSections.MaintenanceCompactResultFailByCompactError);
                    break;
                }
                case CompactProcessExitCodes.FailByError:
                {
                    SendStatistic(DMStatisticSections.MaintenanceCompactResultFailByError);
                    break;
                }
                case CompactProcessExitCodes.ClosedByLock:
                {
                    SendStatistic(DMStatisticSections.MaintenanceCompactResultClosedByLock);
                    break;
                }
                case CompactProcessExitCodes.FailDbFileNotFound:
                {
                    SendStatistic(DMStatisticSections.MaintenanceCompactResultFailDbFileNotFound);
                    break;
                }
                case CompactProcessExitCodes.FailDbFileIsUsing:
                {
                    SendStatistic(DMStatisticSections.MaintenanceCompactResultFailDbFileIsUsing);
                    break;
                }
                case CompactProcessExitCodes.FailNotEnoughDiskSpace:
                {
                    SendStatistic(DMStatisticSections.MaintenanceCompactResultFailNotEnoughDiskSpace);
                    break;
                }
                case CompactProcessExitCodes.FailSchemaNotEqualToEtalon:
                {
                     SendStatistic(DMStatisticSections.MaintenanceCompactResultFailSchemaNotEqualToEtalon);
                    break;
                }
                case CompactProcessExitCodes.FailBackupCreation:
                {
                    SendStatistic(DMStatisticSections.MaintenanceCompactResultFailBackupCreation);
                    break;
                }
                default: break;
            }
        }
        /// <summary>
        /// Sends only the section to the statistics sender; the three user arguments are passed as
        /// empty strings.
        /// </summary>
        private static void SendStatistic(DMStatisticSections statCode)
        {
            string userGUID = "";
            string userLogin = "";
            string userName = "";
            Interop.Datamart.DMStatisticSender.Instance.SendStatistic(userGUID,
                userLogin, userName, statCode);
        }
        #endregion
    }
}
