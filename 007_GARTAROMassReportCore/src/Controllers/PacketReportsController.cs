/*
 * Lists a manager's packet reports with filtering and sorting, and exports a chosen set of them to
 * PDF. The export groups reports by creditor name and copies each report's .doc to a temporary
 * file. The bridge converts that copy with one hidden Word instance, and the PDF goes into a
 * creditor folder under a folder for the current quarter. Along the way the code sends messages,
 * the time left and a predicted finish time, based on a running average per report, to the
 * bridge's progress form. GetMessageForReportsWithoutFileInFS uses the same path rule to name the
 * reports the export will skip.
 */
using log4net;

using Microsoft.Office.Interop.Word;

using GARTARO.MassReport.Interfaces.PacketReports;

using OBVEVO.Domain.FileStorage;
using OBVEVO.Domain.MassReport;
using OBVEVO.Domain.MassReport.PacketReport;
using OBVEVO.Common;
using OBVEVO.SharpUtils;

using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace GARTARO.MassReport.Core.Controllers
{
    public class PacketReportsController : IPacketReportsController
    {
        private IPacketReportsDAO _dao;
        private IPacketReportsBridge _bridge;
        /// <summary>
        /// Passed to the DAO to select whose reports are loaded.
        /// </summary>
        public Guid _managerId;
        private ILog _log = LogManager.GetLogger(typeof(PacketReportsController));

        public PacketReportsController(IPacketReportsDAO packetReportsDAO, IPacketReportsBridge bridge, Guid managerId)
        {
            _dao = packetReportsDAO;
            _bridge = bridge;
            _managerId = managerId;
        }

        public PacketReportContent GetContent()
        {
            var reports = GetFilteredList(null);

            // One entry is built for each distinct id and name pair found in the unfiltered report
            // list.
            var creditors = reports.GroupBy(report => new { report.CreditorId, report.CreditorName })
                                              .Select(group => new ReportCreditor
                                              {
                                                  CreditorId = group.Key.CreditorId,
                                                  CreditorName = group.Key.CreditorName
                                              });


            // Example: creditor ids 1 and 2 both named "Bank" and id 3 named "BANK" give three
            // id-name pairs. Grouping by lower-cased name then keeps only the first pair, so one
            // entry remains.
            var creditorNameGroups = creditors.GroupBy(c => c.CreditorName.ToLower()).Select(c => c.First()).ToList();

            var response = new PacketReportContent
            {
                Reports = reports,
                Creditors = creditorNameGroups
            };

            return response;
        }

        public List<PacketReport> GetFilteredList(PacketReportFiltering filters)
        {
            var reports = _dao.GetAllReports(_managerId).ToList();

            // Reports with status None are dropped whether or not filters are given. With null
            // filters the list is returned in DAO order.
            reports.RemoveAll(r => r.Status == ReportStatus.None);

            if (filters != null)
            {
                // The selected-creditors mode with no creditors chosen empties the list, and the
                // later steps then run on an empty list.
                if (filters.Creditors.Length == 0 && filters.CreditorFiltrationType == CreditorFiltrationType.Selected)
                    reports.Clear();

                // Status None in the filter means any status is kept.
                if (filters.Status != ReportStatus.None)
                    reports.RemoveAll(r => r.Status != filters.Status);

                // Creditor names are lower-cased before the lookup, so the filter array must hold
                // lower-case names to match.
                if (filters.Creditors.Length > 0)
                    reports.RemoveAll(r => !filters.Creditors.Contains(r.CreditorName.ToLower()));

                // Sorting is by debtor name only, either ascending or descending.
                reports = filters.IsSortProceduresAsc ? reports.OrderBy(r => r.DebtorName).ToList() : reports.OrderByDescending(r => r.DebtorName).ToList();
            }


            return reports;
        }

        public void ShowWarning(string message, IWin32Window owner)
        {
            Alert.Warning(owner, message);
        }

        /// <summary>
        /// Opens Explorer on the same quarter folder that SaveReportPacket writes into. Example: if
        /// GetQuarterPart returns 1, the folder is named 2кв_ followed by the current year.
        /// </summary>
        public void OpenReportsFolder()
        {
            var reportsPath = Path.Combine(Settings.Instance.AConnectedFMRoot, AMAFileStorage.PacketReport.GetFolderName());
            var currentQuarterFolderName = $"{QuarterHelper.GetQuarterPart(DateTime.Now) + 1}кв_{DateTime.Now.Year}";
            var saveFolderPath = Path.Combine(reportsPath, currentQuarterFolderName);

            Process.Start("explorer.exe", saveFolderPath);
        }

        public string SaveReportPacket(List<PacketReport> reports)
        {
            ProgressFormShowMessage("Создаем объект Word Application...");

            _Application wordApp = null;
            // If the bridge's object is not a Word _Application, wordApp stays null and
            // ConvertReportToPdf receives null.
            var app = _bridge.CreateWordApp() as _Application;

            if (app != null)
            {
                wordApp = app;
                wordApp.Visible = false;
            }

            var startSaveTime = DateTime.Now.TimeOfDay;

            var reportsPath = Path.Combine(Settings.Instance.AConnectedFMRoot, AMAFileStorage.PacketReport.GetFolderName());

            var currentQuarterFolderName = $"{QuarterHelper.GetQuarterPart(DateTime.Now) + 1}кв_{DateTime.Now.Year}";
            var currentQuarterFolderPath = Path.Combine(reportsPath, currentQuarterFolderName);
            Directory.CreateDirectory(currentQuarterFolderPath);

            // Grouping here uses the exact creditor name, unlike the case-insensitive grouping in
            // GetContent.
            var reportsByCreditors = reports.GroupBy(r => r.CreditorName);

            // The estimate starts at 10 seconds per report, and this seed stays in the times list
            // for the whole run. Example: 6 reports give 00:01:00 left and a finish time one
            // minute after the start.
            double currentAvgTime = 10;
            var timeUpdateStopwatch = new Stopwatch();
            List<double> times = new List<double>() { currentAvgTime };

            int currentSavingReportsCount = reports.Count;
            int savedReports = 0;
            var timeLeft = TimeSpan.FromSeconds(currentAvgTime * currentSavingReportsCount);
            var predictedFinishTime = startSaveTime.Add(timeLeft);

            _bridge.ProgressFormUpdateActivityInfo(timeLeft.ToString("hh\\:mm\\:ss"), predictedFinishTime.ToString("hh\\:mm\\:ss"), 0);

            try
            {
                foreach (var creditorReportGroup in reportsByCreditors)
                {
                    // Each creditor gets a subfolder of the quarter folder, named by
                    // GetCreditorFolderName. CreateDirectory does nothing if the folder already
                    // exists.
                    var creditorSavingFolderPath = Path.Combine(currentQuarterFolderPath, GetCreditorFolderName(creditorReportGroup.Key));
                    Directory.CreateDirectory(creditorSavingFolderPath);

                    int reportsForCreditorCount = creditorReportGroup.Count();

                    int currentCreditormReport = 1;

                    foreach (var report in creditorReportGroup)
                    {
                        timeUpdateStopwatch.Start();
                        _log.Info($"Начинаем переводить в PDF отчет {report.FileName} по кредитору {creditorReportGroup.Key}");
                        ProgressFormShowMessage($"Сохраняем отчет {currentCreditormReport} из {reportsForCreditorCount} {report.DebtorName} ({report.ProcedureShortName})" +
                            $"  для кредитора {creditorReportGroup.Key}");

                        var reportFolderPath = _bridge.GetReportFolderPath(report.ManProcId);
                        var reportPath = Path.Combine(reportFolderPath, report.FileName + ".doc");

                        // A report whose .doc is missing is skipped before the inner try, so its
                        // finally block does not run. It is then not counted in savedReports, the
                        // percent or the time estimate.
                        if (!File.Exists(reportPath))
                        {
                            currentCreditormReport++;
                            continue;
                        }

                        // The conversion works on a copy named _temp.doc in the report's own
                        // folder, which leaves the original untouched. Copy without overwrite
                        // throws if a _temp.doc is already there, and that exception goes to the
                        // catch below.
                        var backupTempFilePath = Path.Combine(reportFolderPath, "_temp.doc");

                        try
                        {
                            File.Copy(reportPath, backupTempFilePath);

                            //В отчете загруженном после даты перехода не производится установка флага FormattingEnabled
                            if (report.Status > ReportStatus.Ready)
                                File.SetAttributes(backupTempFilePath, FileAttributes.Normal);

                            var reportPdfPath = Path.Combine(creditorSavingFolderPath, report.FileName + ".pdf");

                            // An existing PDF of the same name is kept, and the new one gets the
                            // next free indexed name instead.
                            if (File.Exists(reportPdfPath))
                                reportPdfPath = GetFileNewNameByIndex(reportPdfPath);

                            _bridge.ConvertReportToPdf(backupTempFilePath, reportPdfPath, wordApp);
                            // Attributes are reset again before the delete, since File.Delete
                            // refuses a read-only file.
                            File.SetAttributes(backupTempFilePath, FileAttributes.Normal);
                            File.Delete(backupTempFilePath);
                        }
                        catch (Exception e)
                        {
                            _log.Error($"Произошла ошибка при переводе отчета {report.FileName} по кредитору {creditorReportGroup.Key} в PDF", e);
                            // The continue does not skip the finally block, so a failed report is
                            // still counted as processed in the progress figures.
                            File.Delete(backupTempFilePath);

                            continue;
                        }
                        finally
                        {
                            currentCreditormReport++;

                            // Integer division gives whole seconds, so 2500 ms counts as 2.
                            // Example: times holding the seed 10 and 2 give an average of 6, and
                            // with 4 reports left that is 24 seconds.
                            var saveTime = timeUpdateStopwatch.ElapsedMilliseconds / 1000;
                            times.Add(saveTime);
                            currentAvgTime = times.Sum() / times.Count;

                            currentSavingReportsCount--;
                            savedReports++;

                            var savedPercent = savedReports * 100.0 / reports.Count;
                            timeLeft = TimeSpan.FromSeconds(currentAvgTime * currentSavingReportsCount);
                            // The finish time is the start plus the full report count times the
                            // average, not the time left added to now. Example: 6 reports at 6
                            // seconds give the start plus 36 seconds, and 2 saved of 6 give 33.3,
                            // shown as 33 percent.
                            predictedFinishTime = TimeSpan.FromSeconds((double)reports.Count * currentAvgTime).Add(startSaveTime);

                            _bridge.ProgressFormUpdateActivityInfo(timeLeft.ToString("hh\\:mm\\:ss"), predictedFinishTime.ToString("hh\\:mm\\:ss"), (int)Math.Round(savedPercent));
                            timeUpdateStopwatch.Reset();
                        }
                    }
                }

                // The returned path is the packet reports root, not the quarter folder the PDFs
                // went into.
                return reportsPath;
            }
            catch (DirectoryNotFoundException ex)
            {
                _log.Error($"Произошла ошибка во время сохранения пакета отчетов по кредиторам из-за длинного пути", ex);
                throw;
            }
            catch (Exception ex)
            {
                _log.Error($"Произошла ошибка во время сохранения пакета отчетов по кредиторам", ex);

                throw;
            }
            finally
            {
                // Runs on success and on any exception, so the hidden Word process is quit and its
                // COM reference released once per call.
                if (wordApp != null)
                {
                    wordApp.Quit();

                    System.Runtime.InteropServices.Marshal.ReleaseComObject(wordApp);
                }

                timeUpdateStopwatch.Stop();
            }
        }

        /// <summary>
        /// Checks the same report folder and FileName.doc path that SaveReportPacket skips when the
        /// file is missing, and returns an empty string if every file exists. Example: two missing
        /// reports give one message listing "A(x), B(y)", joined by a comma and space. A single
        /// missing report uses the singular wording.
        /// </summary>
        public string GetMessageForReportsWithoutFileInFS(List<PacketReport> reports)
        {
            var result = string.Empty;

            var reportsWithoutFileDescription = new List<string>();

            foreach (var report in reports)
            {
                var reportFolderPath = _bridge.GetReportFolderPath(report.ManProcId);
                var reportPath = Path.Combine(reportFolderPath, report.FileName + ".doc");

                if (!File.Exists(reportPath))
                {
                    var reportDescription = $"{report.DebtorName}({report.ProcedureShortName})";
                    reportsWithoutFileDescription.Add(reportDescription);
                }
            }

            if (reportsWithoutFileDescription.Count > 0)
            {
                result = reportsWithoutFileDescription.Count == 1 ?
                    $"Не удалось сохранить отчет для кредиторов по процедуре {reportsWithoutFileDescription.First()}, т.к. отчет отсутствует в файловом хранилище." :
                    $"Не удалось сохранить отчеты для кредиторов по процедурам {reportsWithoutFileDescription.Aggregate((a, b) => a + ", " + b)}, т.к. отчеты отсутствуют в файловом хранилище.";
            }

            return result;
        }

        public void SendStatisticToDatamart(int markNumber)
        {
            _bridge.SendStatisticToDatamart(markNumber);
        }

        public void ProgressFormStart(string title, string initMessage, IWin32Window owner, bool cancellable = true, bool withProgressBar = true)
        {
            _bridge.ProgressFormStart(title, initMessage, owner, cancellable, withProgressBar);
        }

        public void ProgressFormClose()
        {
            _bridge.ProgressFormClose();
        }

        public void ProgressFormShowMessage(string message)
        {
            _bridge.ProgressFormShowMessage(message);
        }

        /// <summary>
        /// Removes double quotes and turns spaces into underscores, so Alpha "Beta" becomes
        /// Alpha_Beta. Other characters pass through unchanged.
        /// </summary>
        private string GetCreditorFolderName(string creditorName)
        {
            creditorName = creditorName.Replace("\"", "");
            creditorName = creditorName.Replace(" ", "_");

            return creditorName;
        }

        /// <summary>
        /// Splits the name without extension on '_'. If the last part is an integer it is
        /// incremented; otherwise _1 is appended, and the result always ends in .pdf. The method
        /// recurses until it finds a free name, so report.pdf becomes report_1.pdf, then
        /// report_2.pdf. A name that already ends in a number, such as act_7, continues from it as
        /// act_8.
        /// </summary>
        private string GetFileNewNameByIndex(string existingFile)
        {
            var folderPath = Directory.GetParent(existingFile).FullName;
            var fileName = Path.GetFileNameWithoutExtension(existingFile);
            var fileParams = fileName.Split('_');
            string newFileName;

            if (int.TryParse(fileParams.Last(), out int existingFileIndex))
            {
                fileParams[fileParams.Length - 1] = (existingFileIndex + 1).ToString();
                newFileName = string.Join("_", fileParams) + ".pdf";
            }
            else
            {
                newFileName = fileName + "_1.pdf";
            }

            var newfilePath = Path.Combine(folderPath, newFileName);

            if (File.Exists(newfilePath))
                newfilePath = this.GetFileNewNameByIndex(newfilePath);

            return newfilePath;
        }
    }
}
