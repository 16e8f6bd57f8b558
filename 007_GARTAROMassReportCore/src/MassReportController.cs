/*
 * Handles the mass report screen's work. It reads quarters, managers and reports through the data
 * access object, changes report statuses and saves them, and manages each report's files on disk.
 * Dialogs, file naming, folder lookup, generation and statistics go through the preview bridge
 * given to the constructor. The controller itself builds paths, makes backups and cleans up. A
 * status change runs through CatchAction, which either deletes reports or stamps them via
 * MakeReports, then fills in missing attachments, saves each report, can archive HTML templates,
 * and removes temp files. PrepareDocumentsForMyArbitr rebuilds a per-report folder: the old
 * contents go to a timestamped backup, and attachments, the report and a generated petition are
 * copied in with page counts in their names.
 */
using GARTARO.MassReport.Core.Services;
using GARTARO.MassReport.Data;
using GARTARO.MassReport.Interfaces;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Domain.FileStorage;
using OBVEVO.Domain.MassReport;
using OBVEVO.Domain.MassReport.Settings;
using OBVEVO.SharpUtils;
using OBVEVO.SharpUtils.Statistic;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using WinForms = System.Windows.Forms;

namespace GARTARO.MassReport.Core
{
    /// <summary>
    /// Holds no report state of its own between calls; every method works from its arguments, the
    /// data access object, the bridge and the shared Settings and ProcessTimeHelper singletons.
    /// </summary>
    public class MassReportController : IMassReportController
    {
        private readonly ILog _log = LogManager.GetLogger(typeof(MassReportController));

        private MassReportDAO _reportDAO;
        /// <summary>
        /// When true, the manager list is loaded and report queries are not narrowed to _managerId;
        /// when false, every query is forced to _managerId.
        /// </summary>
        private Boolean _isEnt;
        private Guid _userId;
        public Guid UserId
        {
            get
            {
                return _userId;
            }
        }
        private Guid _managerId;
        private readonly IReportPreviewBridge _reportPreviewBridge;
        /// <summary>
        /// Created here rather than injected; counts pages for .doc, .docx and .pdf files so the
        /// counts can be put into copied file names.
        /// </summary>
        private readonly FilePageCounterService _pageCounterService;

        public MassReportController(MassReportDAO reportDAO, bool isEnterprise, Guid userId, Guid managerId, IReportPreviewBridge reportPreviewBridge)
        {
            _reportDAO = reportDAO;
            _isEnt = isEnterprise;
            _userId = userId;
            _managerId = managerId;
            _reportPreviewBridge = reportPreviewBridge;
            _pageCounterService = new FilePageCounterService();
        }

        public MassReportContent GetContent()
        {
            // Reports are always loaded for the quarter that contains the current local date, not
            // for a quarter chosen by the user.
            Quarter currentQuarter = QuarterHelper.GetQuarterByDate(DateTime.Now);
            // In enterprise mode a new Guid() is passed instead of the user's manager id, and the
            // managers list is filled; otherwise managers stays null.
            Guid managerId = _isEnt ? new Guid() : _managerId;

            return new MassReportContent()
            {
                quarters = _reportDAO.GetQuartersList(),
                managers = _isEnt ? _reportDAO.GetManagerList() : null,
                reports = _reportDAO.GetReportsByQuarter(currentQuarter, managerId),
            };
        }

        /// <summary>
        /// The dialog helpers forward to the bridge, which takes the message first and the owner
        /// window second.
        /// </summary>
        public bool AlertYesNo(IWin32Window owner, string message)
        {
            return _reportPreviewBridge.AlertYesNo(message, owner);
        }

        public bool? AlertYesNoCancel(WinForms.IWin32Window owner, string message) => _reportPreviewBridge.AlertYesNoCancel(message, owner);


        public void ShowMessage(IWin32Window owner, string message)
        { 
            _reportPreviewBridge.ShowMessage(message, owner);
        }

        public List<Report> GetFilteredReportList(MassReportFiltering filterProps) //Фильтрация списка отчетов
        {
            // This overwrites any ManagerId the caller put in the filter object, so a
            // non-enterprise user cannot query other managers' reports; the caller's object is
            // changed in place.
            if (!_isEnt)
                filterProps.ManagerId = _managerId;
            return _reportDAO.GetReportsByFilters(filterProps);
        }

        public void CatchAction(MassReportAction action, WinForms.IWin32Window owner = null)
        {
            // An action without a status returns before timing starts, so nothing is recorded for
            // it.
            if (!action.ReportAction.HasValue)
                return;
            // The subprocess is started before the try so that the finally block always ends it
            // and records the result, including for cancelled actions and errors.
            var taskId = ProcessTimeHelper.Instance.StartSubprocess(OBVEVO.Domain.ProcessTimeHelper.ProcessType.Updating);
            try
            {
                if (action.IsCancelAction)
                    return;

                var updatedReports = new List<Report>();

                // ReportStatus.None means delete. DeleteReports leaves updatedReports empty, so
                // the method returns at the next check without saving or cleaning temp files.
                switch (action.ReportAction)
                {
                    case ReportStatus.None:
                        DeleteReports(action.ReportList);
                        break;
                    default:
                        updatedReports = MakeReports(action);
                        break;
                }

                if (!updatedReports.Any())
                    return;
                // Attachments are filled in before UpdateReports so that the saved row already
                // contains the attachments JSON.
                AddAttachmentsIfNot(updatedReports);
                UpdateReports(updatedReports);
                // Templates are collected before ClearTempFiles runs, because both use the same
                // <id>.html files in the temp report folder; clearing first would leave nothing to
                // copy.
                if (Settings.Instance.MassReportSaveTemplates)
                    CollectHtmlTemplates(updatedReports);
                foreach (var report in updatedReports)
                    ClearTempFiles(report.ManProcId);

                // Only a single-report approval opens the document; mass approvals just save.
                if (!action.IsMassAction && action.ReportAction == ReportStatus.Approved)
                    OpenReport(action.ReportList.First(), owner);
            }
            catch (Exception e)
            {
                // Errors are logged and not rethrown, so callers get no signal that saving failed.
                _log.Error("Произошла ошибка при обновлении отчетов", e);
            }
            finally
            {
                ProcessTimeHelper.Instance.EndSubprocess(taskId);
                ProcessTimeHelper.Instance.RecordResult();
            }
        }

        /// <summary>
        /// Changes the passed Report objects in place and returns those same objects; nothing is
        /// saved here.
        /// </summary>
        public List<Report> MakeReports(MassReportAction action)
        {
            var savingList = new List<Report>();
            Quarter quarter = QuarterHelper.GetQuarterByDate(DateTime.Now);
            bool isApproved = action.ReportAction == ReportStatus.Approved;

            foreach (var report in action.ReportList)
            {
                // Value is safe here only because CatchAction has already returned when
                // ReportAction has no value; a direct call with a null status throws
                // InvalidOperationException.
                report.Status = action.ReportAction.Value;
                // This name is used only if the report had none; UpdateReports regenerates
                // FileName for every report before saving anyway.
                if (String.IsNullOrEmpty(report.FileName))
                    report.FileName = _reportPreviewBridge.SetFileName(report.ManProcId); 

                report.StoredDate = DateTime.Now;
                // The period is always reset to the current quarter, whatever quarter the report
                // was in before.
                report.PeriodStartDate = quarter.StartDate;
                report.PeriodEndDate = quarter.EndDate;

                _reportPreviewBridge.ChangeDocumentEditability(report, isApproved);

                // These checks depend on the numeric order of ReportStatus. A status at or above
                // Ready stamps ReadyDate, and one at or above Approved also stamps ApproveDate.
                // SentDate is set only for Sent exactly.
                if (action.ReportAction >= ReportStatus.Ready)
                    report.ReadyDate = DateTime.Now;
                if (action.ReportAction >= ReportStatus.Approved)
                    report.ApproveDate = DateTime.Now;
                if (action.ReportAction == ReportStatus.Sent)
                    report.SentDate = DateTime.Now;

                savingList.Add(report);
            }

            return savingList;
        }

        /// <summary>
        /// Добавляет вложения в пустые отчеты
        /// </summary>
        /// <param name="reports">Отчеты</param>
        private void AddAttachmentsIfNot(List<Report> reports)
        {
            foreach (var report in reports)
            {
                // Only null or empty JSON is replaced; existing attachment lists are kept as they
                // are, even an empty serialized list.
                if (String.IsNullOrEmpty(report.AttachmentsJson))
                {
                    var attachments = _reportPreviewBridge.GetAttachmentsForNewReport(report.ManProcId);
                    report.AttachmentsJson = JsonConvert.SerializeObject(attachments);
                }
            }
        }

        /// <summary>
        /// A report's files are touched only after the bridge reports a successful backup.
        /// Otherwise the row is removed only when its status is None, and reports in any other
        /// status are kept.
        /// </summary>
        private void DeleteReports(List<Report> reports)
        {
            foreach (var report in reports)
            {
                var backupCreated = _reportPreviewBridge.CreateBackup(report);
                if (backupCreated)
                {
                    _reportDAO.Delete(report);

                    string procFolderPath = _reportPreviewBridge.GetProcedureFolderPath(report.ManProcId);
                    // The whole attachments folder of the procedure is emptied, not only the files
                    // of this report.
                    string attachedDocsFolderPath = Path.Combine(procFolderPath, AMAFileStorage.Attachment.GetFolderName());
                    if (Directory.Exists(attachedDocsFolderPath))
                        ClearDirectory(attachedDocsFolderPath);

                    // The per-report documents folder is not deleted but moved into a timestamped
                    // .bak_ sibling by CreateArbitrDocsBackup.
                    string reportFolderPath = Path.Combine(Path.Combine(procFolderPath, AMAFileStorage.Report.GetFolderName()), report.FileName);
                    if (Directory.Exists(reportFolderPath))
                        CreateArbitrDocsBackup(reportFolderPath);
                }
                else
                {
                    if (report.Status == ReportStatus.None)
                        _reportDAO.Delete(report);
                }
            }
        }
        /// <summary>
        /// Public and also called by CatchAction. FileName is always regenerated from the manProcId
        /// before the row is created or updated under the current user id.
        /// </summary>
        public void UpdateReports(List<Report> updatedReports)
        {
            foreach (var report in updatedReports)
            {
                report.FileName = _reportPreviewBridge.SetFileName(report.ManProcId);
                _reportDAO.CreateOrUpdate(report, _userId);
            }
        }

        private void CollectHtmlTemplates(List<Report> reports)
        {
            // The source is <temp>/<report folder>/<manProcId>.html, the same location that
            // ClearTempFiles later empties.
            string tempPath = Path.Combine(Path.GetTempPath(), AMAFileStorage.Report.GetFolderName());
            // Templates are grouped into one subfolder per day under the storage root. The folder
            // name comes from ToShortDateString, so its format follows the current culture.
            string reportFolder = Path.Combine(Settings.Instance.AConnectedFMRoot, AMAFileStorage.ReportTemplate.GetFolderName(), DateTime.Now.ToShortDateString());
            Directory.CreateDirectory(reportFolder);
            foreach (var report in reports)
            {
                string htmlTemplateFileName = Path.Combine(tempPath, report.ManProcId + ".html");
                if(File.Exists(htmlTemplateFileName))
                    File.Copy(htmlTemplateFileName, Path.Combine(reportFolder, $"{_reportPreviewBridge.SetFileName(report.ManProcId)}_{report.ManProcId}.html"), true);
            }
        }

        /// <summary>
        /// Deletes every file and every directory at any depth under the temp report folder whose
        /// name contains the manProcId string. All errors are ignored, including a missing temp
        /// folder, which makes GetFiles throw into the outer catch.
        /// </summary>
        private void ClearTempFiles(Guid manProcId)
        {
            string param = manProcId.ToString();
            DirectoryInfo di = new DirectoryInfo(Path.Combine(Path.GetTempPath(), AMAFileStorage.Report.GetFolderName()));

            try
            {
                FileInfo[] files = di.GetFiles($"*{param}*", SearchOption.AllDirectories);
                foreach (var file in files)
                {
                    try
                    {
                        file.Delete();
                    }
                    catch
                    {

                    }
                }

                DirectoryInfo[] dirs = di.GetDirectories($"*{param}*", SearchOption.AllDirectories);
                foreach (var dir in dirs)
                {
                    try
                    {
                        // A matching directory may already be gone because a matching parent was
                        // deleted recursively earlier in the loop, so existence is checked again.
                        if (dir.Exists)
                            dir.Delete(true);
                    }
                    catch
                    {

                    }
                }
            }
            catch { }
        }

        /// <summary>
        /// Times the data collection as its own subprocess. The finally block ends it even when the
        /// bridge throws, but unlike CatchAction it does not call RecordResult.
        /// </summary>
        public GenerationReport PrepareReportData(Report report)
        {
            var prepareDataId = ProcessTimeHelper.Instance.StartSubprocess(OBVEVO.Domain.ProcessTimeHelper.ProcessType.DataCollection);
            try
            {
                return _reportPreviewBridge.PreparePersonal(report);
            }
            finally
            {
                ProcessTimeHelper.Instance.EndSubprocess(prepareDataId);
            }
        }

        public GenerationReport PrepareReportDataWithValidation(MassReportAction action, IWin32Window owner)
        {
            return _reportPreviewBridge.PreparePersonalWithValidation(action, owner);
        }

        public string GetCurrentManagerSign()
        {
            return _reportPreviewBridge.GetManagerSign();
        }

        public string GetCurrentReportPreviewOptionsJson()
        {
            return _reportPreviewBridge.GetReportPreviewOptions();
        }

        public string GetCurrentSectionSettingsJson()
        {
            return _reportPreviewBridge.GetSectionSettings();
        }

        /// <summary>
        /// Returns the bridge's result as is; what true means depends on GenerationWithConfirm.
        /// </summary>
        public bool PrintReport(PrintParams printParams, object wordObject)
        {
            return _reportPreviewBridge.GenerationWithConfirm(printParams, wordObject);
        }

        public void FillSignImageCacheData(Guid manProcId, Guid managerId) => _reportPreviewBridge.FillSignImageCacheData(manProcId, managerId);

        /// <summary>
        /// A report with no file name, or in Stored status, is shown as a generated preview; any
        /// other report opens its saved .doc through the shell file association.
        /// </summary>
        public void OpenReport(Report report, IWin32Window owner)
        {
            try
            { 
                if (String.IsNullOrEmpty(report.FileName) || report.Status == ReportStatus.Stored)
                {
                    _reportPreviewBridge.ShowPersonalPreviewReportAU(report.ManProcId, report.ProcedureId, owner);
                }
                else
                {
                    string reportFolder = Path.Combine(_reportPreviewBridge.GetProcedureFolderPath(report.ManProcId), AMAFileStorage.Report.GetFolderName());
                    // Collapses doubled backslashes and then restores a leading UNC prefix. For
                    // example, @"\\srv\share" plus "Reports" plus "A" gives
                    // @"\\srv\share\Reports\A". Replace turns that into
                    // @"\srv\share\Reports\A.doc", and the check below prepends one backslash
                    // again to give @"\\srv\...".
                    string path = Path.Combine(reportFolder, report.FileName).Replace("\\\\", "\\") + ".doc";
                    if (path.ElementAt(0) == '\\')
                        path = "\\" + path;
                    if (!File.Exists(path))
                    {
                        // A missing file is reported to the user and the method returns normally
                        // instead of throwing.
                        Alert.Warning(owner, "Отчет по пути " + path + " не был найден, возможно он был удален или перемещен, переутвердите отчет чтобы открыть.");
                        return;
                    }
                    Process.Start(path);
                }
            }
            catch (Exception ex)
            {
                // Any failure is rethrown as a plain Exception that carries only the message, so
                // callers see neither the original type nor the inner exception.
                throw new Exception(ex.Message);
            }
        }

        /// <summary>
        /// Builds the same .doc path as OpenReport, with the same backslash handling. An empty
        /// fileName is replaced by the name the bridge would generate, so a report that was never
        /// saved still gets a predictable path.
        /// </summary>
        public string GetReportFullPath(Guid manProcId, string fileName)
        {
            string procedureFolderPath = _reportPreviewBridge.GetProcedureFolderPath(manProcId);
            string reportFolder = Path.Combine(procedureFolderPath, AMAFileStorage.Report.GetFolderName());
            if (String.IsNullOrEmpty(fileName))
                fileName = _reportPreviewBridge.SetFileName(manProcId);
            string fullPath = Path.Combine(reportFolder, fileName).Replace("\\\\", "\\") + ".doc";
            if (fullPath.ElementAt(0) == '\\')
                fullPath = "\\" + fullPath;
            return fullPath;
        }

        public bool CheckNetworkFileStorageAccess()
        {
            bool fileStorageAccess = false; //Проверяем, доступ к папке с файлами

            // Only a root starting with \\ (a UNC path) is checked; any other root is reported as
            // accessible without touching the disk.
            string tempRoot = Settings.Instance.AConnectedFMRoot;
            //Если подключение по \\ то доступ скорее всего сетевой
            if (tempRoot.StartsWith("\\\\"))
            {
                //Если подключение по \\, несколько раз пробуем подключиться к папке
                for (int i = 0; i < 3; i++)
                {
                    //Если доступ удалось получить, выходим из цикла
                    if (Directory.Exists(Settings.Instance.AConnectedFMRoot))
                    {
                        fileStorageAccess = true;
                        break;
                    }

                    // The calling thread is blocked for up to three 3-second waits. The wait also
                    // happens after the third failed attempt, so a failure returns after about 9
                    // seconds.
                    ProgressFormShowMessage($"Не удалось подключиться, попытка {i + 1} из 3...");
                    //Если не удалось подключиться, ждем 3сек и пробуем снова
                    System.Threading.Thread.Sleep(3000);
                }
            }
            else
                fileStorageAccess = true;

            return fileStorageAccess;
        }

        public Report GetByManProcId(Guid manProcId)
        {
            // Looks up the current quarter's report by its key and end date, and falls back to
            // GetReportWithoutStatus for the same quarter when the first lookup returns null.
            var quarter = QuarterHelper.GetQuarterByDate(DateTime.Now);
            return _reportDAO.GetByCustomKey(manProcId, quarter.EndDate) ?? _reportDAO.GetReportWithoutStatus(manProcId, quarter);
        }

        public void SendStatusChangeStatistic(ReportStatus status)
        {
            _reportPreviewBridge.SendStatusChangeStatistic(status);
        }

        /// <summary>
        /// Keeps the reports that still need a document: those in status None and those whose
        /// expected .doc is missing. For example, an Approved report whose file was deleted is
        /// included, and one whose file exists is not.
        /// </summary>
        public List<Report> GetReportsForPrint(List<Report> reportList)
        {
            var result = new List<Report>();
            foreach (var report in reportList)
            {
                if(report.Status == ReportStatus.None || !File.Exists(this.GetReportFullPath(report.ManProcId, report.FileName)))
                    result.Add(report);
            }
            return result;
        }

        public bool GetSupportIsActive()
        {
            return _reportPreviewBridge.GetSupportIsActive();
        }

        public void ShowInactiveSupportWarning(IWin32Window window)
        {
            _reportPreviewBridge.ShowInactiveSupportWarning(window);
        }

        public bool OpenAttachedDocsForm(Report report, IWin32Window owner)
        {
            return _reportPreviewBridge.OpenAttachedDocsForm(report, owner);
        }

        /// <summary>
        /// The documents folder is named after report.FileName inside the procedure's report
        /// folder; when it does not exist the method returns without opening anything.
        /// </summary>
        public void OpenDocSignForm(Guid manProcId)
        {
            var report = this.GetByManProcId(manProcId);

            string procedureFolderPath = _reportPreviewBridge.GetProcedureFolderPath(manProcId);
            string reportFolder = Path.Combine(procedureFolderPath, AMAFileStorage.Report.GetFolderName());
            
            string fullPath = Path.Combine(reportFolder, report.FileName);

            //Если папки не существует, то для нее не будет документов
            if(!Directory.Exists(fullPath))
                return;

            _reportPreviewBridge.OpenDocSignForm(fullPath);
        }

        /// <summary>
        /// Builds the documents folder for Мой Арбитр for one report and reports each step to the
        /// progress form, which the caller is expected to have started.
        /// </summary>
        public void PrepareDocumentsForMyArbitr(Guid manProcId)
        {
            var report = this.GetByManProcId(manProcId);

            string procedureFolderPath = _reportPreviewBridge.GetProcedureFolderPath(manProcId);
            string massLettersFolderPath = Path.Combine(procedureFolderPath,
                AMAFileStorage.Report.GetFolderName());
            
            string reportCreateFolderPath = Path.Combine(massLettersFolderPath, report.FileName);
            // Existing contents are moved to a timestamped backup and the folder is emptied, so
            // the non-overwriting File.Copy calls below do not hit earlier files.
            if (Directory.Exists(reportCreateFolderPath))
                this.CreateArbitrDocsBackup(reportCreateFolderPath);
            else
                Directory.CreateDirectory(reportCreateFolderPath);

            try
            {
                ProgressFormShowMessage("Копируем файлы в папку с документами для Мой Арбитр...");
                //Копируем файлы
                List<Attachment> attachments =
                    JsonConvert.DeserializeObject<List<Attachment>>(report.AttachmentsJson);
                string attachedDocsFolder = Path.Combine(procedureFolderPath,
                    AMAFileStorage.Attachment.GetFolderName());
                // Attachment files are read from <attachments folder>/Вложения_<FileName>; if that
                // folder is missing, CopyAttachmentsFilesAndCountPages copies nothing.
                string attachedDocsFolderPath = Path.Combine(attachedDocsFolder,
                    "Вложения_" + report.FileName);
                this.CopyAttachmentsFilesAndCountPages(attachments, attachedDocsFolderPath, reportCreateFolderPath);

                ProgressFormShowMessage("Считаем листы и копируем отчет в папку с документами для Мой Арбитр...");
                //Копируем основной отчет
                string reportFilePath = Path.Combine(massLettersFolderPath, report.FileName + ".doc");
                if(!File.Exists(reportFilePath))
                    throw new FileNotFoundException("Файл с отчетом не найден, возможно он был удален или перемещен...");
                var pageReportCount = _pageCounterService.GetWordPageCount(reportFilePath);
                // The page count goes into the name: FileName "X" with 12 Word pages becomes
                // "Отчет_X_12л.doc".
                string resultFileName = $"Отчет_{report.FileName}_{pageReportCount}л.doc";
                string resultFilePath = Path.Combine(reportCreateFolderPath, resultFileName);
                File.Copy(reportFilePath, resultFilePath);

                ProgressFormShowMessage("Генерируем и прикрепляем ходатайство...");
                // The petition file produced by the bridge is moved: it is copied under a name
                // without its tick suffix, and then the original is deleted. An empty path or a
                // missing file skips this step.
                string petitionFilePath = _reportPreviewBridge.GeneratePetition(manProcId);
                if (!String.IsNullOrEmpty(petitionFilePath) && File.Exists(petitionFilePath))
                {
                    string newPetitionFileName = this.DeleteTicksFromDocName(Path.GetFileName(petitionFilePath));
                    string resultPetitionFilePath = Path.Combine(reportCreateFolderPath, newPetitionFileName);
                    File.Copy(petitionFilePath, resultPetitionFilePath);
                    File.Delete(petitionFilePath);
                }
            }
            catch (Exception ex)
            {
                //При ошибке удаляем файлы из папки 
                this.ClearDirectory(reportCreateFolderPath);
                _log.Error("Произошла ошибка при копировании файлов из вложений в папку с документами для арбитра", ex);
                throw;
            }
        }

        public void OpenPacketReportsForm(IWin32Window owner)
        {
            _reportPreviewBridge.OpenPacketReportsForm(owner);
        }

        /// <summary>
        /// Opens Explorer with the report's .doc selected when it exists, opens just the report
        /// folder when it does not, and shows a message when the folder itself is missing. Paths
        /// are quoted so that spaces survive argument parsing.
        /// </summary>
        public void OpenReportFolder(Guid manProcId, string fileName, WinForms.IWin32Window owner)
        {
            string filesFolderPath = _reportPreviewBridge.GetProcedureFolderPath(manProcId);
            string massLettersFolderPath = Path.Combine(filesFolderPath, AMAFileStorage.Report.GetFolderName());
            if (Directory.Exists(massLettersFolderPath))
            {
                string reportFilePath = Path.Combine(massLettersFolderPath, fileName + ".doc");
                if (File.Exists(reportFilePath))
                {
                    reportFilePath = "\"" + reportFilePath + "\"";

                    ProcessStartInfo startInfo = new ProcessStartInfo
                    {
                        FileName = "explorer.exe",
                        Arguments = "/select, " + reportFilePath
                    };
                    Process.Start(startInfo);
                }
                else
                {
                    massLettersFolderPath = "\"" + massLettersFolderPath + "\"";
                    ProcessStartInfo psi = new ProcessStartInfo()
                    {
                        FileName = "explorer.exe",
                        Arguments = massLettersFolderPath
                    };
                    Process.Start(psi);
                }
            }
            else
            {
                string message = "Папка по пути " + massLettersFolderPath + " не найдена.";
                _reportPreviewBridge.ShowMessage(message, owner);
            }
        }

        public void OpenReportSentCreditorsForm(List<Report> reports, IWin32Window owner)
        {
            _reportPreviewBridge.OpenReportSentCreditorsForm(reports, this, owner);
        }

        public void SendStatisticToDatamart(int statisticNumber)
        {
            _reportPreviewBridge.SendStatisticToDatamart(statisticNumber);
        }

        #region Вспомогательные функции

        /// <summary>
        /// The backup is a sibling directory named "&lt;folder&gt;.bak_yyyyMMdd_HHmmss". Only the
        /// top-level files are copied, and then the original is emptied, including its subfolders.
        /// DateTime.Now is read twice, so the two parts come from separate reads.
        /// </summary>
        private void CreateArbitrDocsBackup(string arbitrDocsDirectory)
        {
            string backupDirectory =
                $"{arbitrDocsDirectory}.bak_{DateTime.Now:yyyyMMdd}_{DateTime.Now:HHmmss}";
            try
            {
                Directory.CreateDirectory(backupDirectory);
                this.CopyFilesFromDirectory(backupDirectory, arbitrDocsDirectory);
                this.ClearDirectory(arbitrDocsDirectory);
            }
            catch (DirectoryNotFoundException ex)
            {
                // Both handlers delete a partially created backup before rethrowing.
                // DirectoryNotFoundException is turned into a user-facing message about a file
                // name that is too long.
                if (Directory.Exists(backupDirectory))
                    this.ClearDirectory(backupDirectory, true);
                _log.Error(
                    $"Произошла ошибка, при попытке скопировать слишком длинный файл в папку с бекапом приложений, по отчету АУ",
                    ex);
                throw new DirectoryNotFoundException(
                    "В папке с документами для отправки в Мой Арбитр, имеется файл со слишком длинным названием, удалите или переименуйте его, чтобы сформировать ходатайство.",
                    ex);
            }
            catch (Exception ex)
            {
                if (Directory.Exists(backupDirectory))
                    this.ClearDirectory(backupDirectory, true);
                _log.Error($"Произошла ошибка, при создании бекапа с приложениями по отчету АУ", ex);
                throw;
            }
        }

        /// <summary>
        /// Copies only those files in copyDirectoryPath whose full path equals an attachment's
        /// FullPath exactly (ordinal, case-sensitive), adding page counts to the names where they
        /// can be determined.
        /// </summary>
        private void CopyAttachmentsFilesAndCountPages(List<Attachment> attachments,
            string copyDirectoryPath,
            string targerDirectoryPath)

        {
            if (!Directory.Exists(copyDirectoryPath))
                return;

            // An attachment is kept when it has a FileName or a FileExtension, or when it has a
            // FullPath; only entries missing all three are dropped.
            var attachmentSignDoc = attachments.Where(a => !(string.IsNullOrEmpty(a.FileName)
                                                             && string.IsNullOrEmpty(a.FileExtension))
                                                           || !string.IsNullOrEmpty(a.FullPath));
            if (attachmentSignDoc.Count() == 0 && Directory.Exists(copyDirectoryPath))
            {
                return;
            }

            string[] files = Directory.GetFiles(copyDirectoryPath);
            foreach (var file in files)
            {
                try
                {
                    if (attachmentSignDoc.Any(a => a.FullPath.Equals(file)))
                    {
                        string fileExtension = Path.GetExtension(file);
                        string targetFilePath = Path.Combine(targerDirectoryPath, Path.GetFileName(file));
                        int countPages = 0;
                        // The extension match is case-sensitive, so ".PDF" or ".DOC" fall through
                        // with a count of 0 and are copied under their original name.
                        switch (fileExtension)
                        {
                            case ".doc":
                                {
                                    countPages = _pageCounterService.GetWordPageCount(file);
                                    break;
                                }
                            case ".docx":
                                {
                                    countPages = _pageCounterService.GetWordPageCountOpenXml(file);
                                    break;
                                }
                            case ".pdf":
                                {
                                    countPages = _pageCounterService.GetPdfPageCount(file);
                                    break;
                                }
                        }

                        // A positive count is added before the extension: "act.pdf" with 3 pages
                        // becomes "act_3л.pdf".
                        if (countPages > 0)
                        {
                            string targetFileName = $"{Path.GetFileNameWithoutExtension(file)}_{countPages}л{fileExtension}";
                            targetFilePath = Path.Combine(targerDirectoryPath, targetFileName);
                        }

                        // No overwrite, so a name already present in the target throws and stops
                        // the loop. Files copied before the failure stay, and the caller clears
                        // them.
                        File.Copy(file, targetFilePath);
                    }
                }
                catch (DirectoryNotFoundException ex)
                {
                    string logMessage = "Путь до файла " + Path.GetFileName(file) + " содержит более 255 символов. \n" +
                    "Сократите название файла и перейдите к формированию ходатайства и подписанию документов повторно";
                    _log.Error(logMessage, ex);
                    throw new DirectoryNotFoundException(logMessage, ex);
                }
                catch (FileFormatException ex)
                {
                    string logMessage = "Файл " + Path.GetFileName(file) + " поврежден или содержит неподходящий формат. \n" +
                    "Замените данный файл и перейдите к формированию ходатайства и подписанию документов повторно.";
                    _log.Error(logMessage, ex);
                    throw new FileFormatException(logMessage, ex);
                }
                catch (Exception ex)
                {
                    _log.Error("Произошла ошибка при прикреплении сосчитать количество страниц у файла: " + Path.GetFileName(file), ex);
                    throw;
                }
            }
        }

        /// <summary>
        /// Takes the target first and the source second. Copies only the top-level files,
        /// overwriting existing ones; subfolders are not copied, and a missing source folder copies
        /// nothing.
        /// </summary>
        private void CopyFilesFromDirectory(string targetDirectoryPath, string sourceDirectoryPath)
        {
            if (!Directory.Exists(sourceDirectoryPath))
                return;

            string[] files = Directory.GetFiles(sourceDirectoryPath);

            foreach (string file in files)
            {
                string fileName = Path.GetFileName(file);
                string destinationFilePath = Path.Combine(targetDirectoryPath, fileName);

                File.Copy(file, destinationFilePath, true); // true - перезаписывать существующие файлы в целевой папке
            }
        }

        /// <summary>
        /// Removes the read-only flag first because FileInfo.Delete throws
        /// UnauthorizedAccessException on read-only files. Subfolders are deleted recursively, and
        /// the folder itself is deleted only when asked, after it has been emptied.
        /// </summary>
        private void ClearDirectory(string directoryPath, bool deleteDirectoryAfterClear = false)
        {
            var clearDirectoryInfo = new DirectoryInfo(directoryPath);
            foreach (var file in clearDirectoryInfo.GetFiles())
            {
                var fileAttributes = file.Attributes;
                if ((fileAttributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
                    File.SetAttributes(file.FullName, fileAttributes & ~FileAttributes.ReadOnly);
                file.Delete();
            }

            foreach (var subDirectory in clearDirectoryInfo.GetDirectories())
                subDirectory.Delete(true);

            if (deleteDirectoryAfterClear)
                Directory.Delete(directoryPath);
        }

        /// <summary>
        /// Removes 19 characters starting at the last underscore, that is the underscore and the 18
        /// characters after it. For example, "P_" followed by 18 digits and ".doc" becomes "P.doc".
        /// A name with no underscore, or fewer than 19 characters from it, makes Remove throw
        /// ArgumentOutOfRangeException.
        /// </summary>
        private string DeleteTicksFromDocName(string docName)
        {
            int startIndex = docName.LastIndexOf("_");
            int removeCount = 19; //тики очень длинные, к тому же высчитывать длину и вычитать ее из начала не самая хорошая идея, так что просто захардкодим
            return docName.Remove(startIndex, removeCount);
        }

        #endregion

        #region Методы ProgressForm

        /// <summary>
        /// The progress form methods all forward to the bridge, which owns the form;
        /// ProgressFormShowMessage is also used internally during the network checks and document
        /// preparation.
        /// </summary>
        public void ProgressFormStart(string formTitle, string messageText, bool isFormCancellable = true, IWin32Window owner = null)
        {
            _reportPreviewBridge.ProgressFormStart(formTitle, messageText, isFormCancellable, owner);
        }

        public void ProgressFormClose()
        {
            _reportPreviewBridge.ProgressFormClose();
        }

        public void ProgressFormShowMessage(string messageText)
        {
            _reportPreviewBridge.ProgressFormShowMessage(messageText);
        }

        public IWin32Window GetProgressForm()
        {
            return _reportPreviewBridge.GetProgressForm();
        }

        #endregion

        #region Генерация по плану-графику

        /// <summary>
        /// Returns whatever settings model the bridge's form produces for the given number of
        /// procedures.
        /// </summary>
        public SplitGenerationModel OpenSplitGenerationSettingsForm(int procedureCount, IWin32Window owner)
        {
            return _reportPreviewBridge.OpenSplitGenerationSettingsForm(procedureCount, owner);
        }
        #endregion

        #region Фоновые задачи

        /// <summary>
        /// Forwards the period end date to the bridge and returns the ids it reports as having a
        /// row in the report table.
        /// </summary>
        public IEnumerable<Guid> GetGuidsWithRecordInReportTable(DateTime periodEndDate)
        {
            return _reportPreviewBridge.GetGuidsWithRecordInReportTable(periodEndDate);
        }

        public void OpenFormBackgroundTasks(IWin32Window owner = null)
        {
            _reportPreviewBridge.OpenFormBackgroundTasks(owner);
        }
        /// <summary>
        /// Whether background tasks exist is decided entirely by the bridge.
        /// </summary>
        public bool HaveBackgroundTasks()
        {
            return _reportPreviewBridge.HaveBackgroundTasks();
        }

        #endregion
    }
}
