/*
 * Emails stored manager reports to creditors, with each report addressed by its index in a list.
 * Pre-send checks and message previews read procedure, manager and creditor data through the DAO:
 * managers without email or sign, and creditors with invalid email. UI dialogs, progress display,
 * PDF conversion and the send itself go through the bridge. Sending a report copies its .doc to a
 * temporary file and converts it to PDF with one hidden Word instance. It then sends the PDF,
 * files it beside the report and marks the report sent. Failures collect in a text log, and
 * Dispose quits Word.
 */
using GARTARO.MassReport.Interfaces.ReportSentCreditors;
using GARTARO.NameDeclension.Core.Interfaces;
using log4net;
using OBVEVO.Common;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.FileStorage;
using OBVEVO.Domain.MassReport;
using OBVEVO.Domain.MassReport.CreditorSent;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using Application = Microsoft.Office.Interop.Word.Application;

namespace GARTARO.MassReport.Core.Controllers;

public class ReportSentCreditorsController : IReportSentCreditorsController, IDisposable
{
    /// <summary>
    /// Every reportIndex and startReportIndex argument is a position in this list, which is kept by
    /// reference as passed in.
    /// </summary>
    private readonly List<Report> _reports;
    private readonly IReportSentCreditortsBridge _bridge;
    private readonly IReportSentCreditorsDAO _dao;
    private readonly IDecliner<Declension<string>> _decliner;
    private readonly ILog _log = LogManager.GetLogger(typeof(ReportSentCreditorsController));
    /// <summary>
    /// Failure text from all send calls builds up here for GetErrorsLogs. Nothing in this class
    /// clears it, so it spans every send since construction.
    /// </summary>
    private StringBuilder _sendingErrorsBuilder;
    /// <summary>
    /// InitWordApp creates this on the first send, later conversions reuse it, and Dispose quits
    /// and releases it.
    /// </summary>
    private Application _wordApp = null;

    public ReportSentCreditorsController(
        List<Report> reports,
        IReportSentCreditortsBridge bridge,
        IReportSentCreditorsDAO dao,
        IDecliner<Declension<string>> decliner)
    {
        _reports = reports;
        _bridge = bridge;
        _dao = dao;
        _decliner = decliner;
        _sendingErrorsBuilder = new StringBuilder();
    }

    /// <summary>
    /// CreditorList carries every creditor of the procedure, while the generated body names only
    /// those with IsValidEmail. TotalCount is the size of the whole report list, not of the part
    /// still to send.
    /// </summary>
    public CreditorSentContent GetContentByReportIndex(int reportIndex)
    {
        var report = _reports[reportIndex];
        var managerModel = GetManagerModel(report.ManagerId, report.ManProcId);
        var model = _dao.GetMessageModel(report.ManProcId);
        var creditors = _dao.GetCreditorsByProcedure(report.ManProcId);
        var result = new CreditorSentContent
        {
            MessageSubject = GetSubject(model.FullDebtorName, model.VerdictNumber),
            MessageText = PrepareMessageText(model, creditors),
            ProcedureName = model.FullDebtorName + ", " + model.ProcedureShortName,
            ManagerName = managerModel.FullName,
            ManagerEmail = managerModel.Email,
            HasManagerSign = report.HasManagerSign,
            TotalCount = _reports.Count,
            CreditorList = creditors
        };
        return result;
    }

    /// <summary>
    /// Looks up the manager of each remaining report and keeps a short name for each one whose
    /// Email is null or empty. The HashSet drops repeats when several reports share a manager, and
    /// its order is not defined.
    /// </summary>
    public List<string> GetManagersWithoutEmail(int startReportIndex)
    {
        var managersWithoutEmails = new HashSet<string>();
        var reports = _reports.Skip(startReportIndex);
        foreach (var report in reports)
        {
            var manager = _dao.GetManagerInfo(report.ManProcId);
            // FullName is split on single spaces before the email check, so every manager looked
            // up needs at least two words or names[1] throws. A third word goes in as the middle
            // part, and with four or more words only the first two are used.
            var names = manager.FullName.Split(' ');
            var shortName = StringUtils.ShortName(names[1], names.Length == 3 ? names[2] : "", names[0]);
            if (string.IsNullOrEmpty(manager.Email))
                managersWithoutEmails.Add(shortName);
        }

        return managersWithoutEmails.ToList();
    }

    public string GetCreditorsWithInvalidEmailMessage(int startReportIndex)
    {
        var messageBuilder = new StringBuilder();
        var alreadyInMessage = new HashSet<Guid>();
        var reports = _reports.Skip(startReportIndex);
        messageBuilder.AppendLine("Обнаружены некорректные адреса электронной почты у следующих кредиторов:");
        foreach (var report in reports)
        {
            var creditors = _dao.GetCreditorsByProcedure(report.ManProcId).Where(cr => !cr.IsValidEmail);
            foreach (var creditor in creditors)
            {
                // Add returns false for a creditor already listed from an earlier report, so each
                // creditor appears once, tagged with the debtor of the first report where it was
                // found. The printed number is the set size after the add, which gives 1, 2, 3 in
                // order.
                var isAdded = alreadyInMessage.Add(creditor.CreditorId);
                var email = string.IsNullOrEmpty(creditor.Email) ? "не указана эл.почта" : creditor.Email;
                if (isAdded) messageBuilder.AppendLine($"{alreadyInMessage.Count}.{creditor.CreditorName} - {email} (долж. {report.DebtorName})");
            }
        }

        messageBuilder.AppendLine();
        messageBuilder.AppendLine(
            "Отправка отчетов по указанным адресам невозможна. Необходимо скорректировать адреса и повторить отправку.");
        messageBuilder.AppendLine();
        messageBuilder.AppendLine(
            "Продолжить отправку по корректным адресам или перейти к редактированию?");
        // With no invalid creditors the header and closing questions are wiped, so callers get an
        // empty string rather than a message.
        if (alreadyInMessage.Count == 0)
            messageBuilder.Clear();
        return messageBuilder.ToString();
    }

    public List<string> GetManagersWithoutSign(int startReportIndex)
    {
        var managersWithSign = new List<string>();
        // Only reports from startReportIndex on that have Status above zero and no manager sign
        // are counted. Grouping by ManagerId gives one name per manager, looked up through the
        // first report in the group.
        var reportGroups = _reports.Skip(startReportIndex).Where(r => r.Status > 0 && !r.HasManagerSign).GroupBy(r=>r.ManagerId);
        foreach (var group in reportGroups)
        {
            var procedureId = group.First().ManProcId;
            var manager = _dao.GetManagerInfo(procedureId);
            var names = manager.FullName.Split(' ');
            var shortName = StringUtils.ShortName(names[1], names.Length == 3 ? names[2] : "", names[0]);
            managersWithSign.Add(shortName);
        }

        return managersWithSign;
    }

    /// <summary>
    /// Rebuilds the body for a creditor list the caller supplies, so the addressee lines follow
    /// that list rather than the DAO's.
    /// </summary>
    public string GetNewMessage(int reportIndex, List<SentReportCreditor> creditors)
    {
        var report = _reports[reportIndex];
        var model = _dao.GetMessageModel(report.ManProcId);
        return PrepareMessageText(model, creditors);
    }

    /// <summary>
    /// The manager is resolved from the procedure Id through the DAO.
    /// </summary>
    private SentManagerShortInfo GetManagerModel(Guid managerId, Guid manProcId)
    {
        return _dao.GetManagerInfo(manProcId);
    }

    private string PrepareMessageText(CreditorMessageModel model, List<SentReportCreditor> creditors)
    {
        var messageBuilder = new StringBuilder();
        messageBuilder.AppendLine("Здравствуйте!");
        messageBuilder.AppendLine();
        // The debtor's full name, declined to the genitive case for the sentence below.
        var debtorIntended =
            _decliner.GetDeclension(model.FullDebtorName, false, true, model.IsDebtorWomen, false).Genitive;
        string procedureRusName = null;
        // Short names are compared in lower case: "ри" and "уд" both map to the property-sale
        // wording and "рд" maps to debt restructuring. Any other value leaves procedureRusName
        // null, which string concatenation turns into nothing.
        switch (model.ProcedureShortName.ToLower())
        {
            case "ри": case "уд": 
                procedureRusName = "реализации имущества (РИ)";
                break;
            case "рд": 
                procedureRusName = "реструктуризации долгов (РД)";
                break;
        }

        messageBuilder.AppendLine("В соответствии с положениями Федерального закона № 127-ФЗ «О несостоятельности (банкротстве)» направляем Вам отчет о деятельности АУ в процедуре "
                                  + procedureRusName + " в отношении должника " + debtorIntended + " (дело № " +
                                  model.VerdictNumber + ").");
        // Only creditors with IsValidEmail are named. Each line ends with ";" except the last,
        // which ends with ".", so three creditors give ";", ";", ".". With none, the whole
        // addressee block is left out.
        var listCreditors = creditors.Where(c => c.IsValidEmail).ToList();
        if (listCreditors.Count > 0)
        {
            messageBuilder.AppendLine();
            messageBuilder.AppendLine("Настоящее письмо предназначено для следующих кредиторов:");
            var i = 1;
            foreach (var creditor in listCreditors)
            {
                var iSeperator = i == listCreditors.Count ? "." : ";";
                messageBuilder.AppendLine(creditor.CreditorName + iSeperator);
                i++;
            }
        }
        messageBuilder.AppendLine();
        messageBuilder.AppendLine("Обратите внимание:");
        messageBuilder.AppendLine("Это автоматически сформированное письмо – отвечать на него не требуется.");
        messageBuilder.AppendLine("К письму прикреплен zip-архив, содержащий отчет в формате PDF.");
        messageBuilder.AppendLine();
        messageBuilder.AppendLine("С уважением,");
        messageBuilder.AppendLine("Финансовый управляющий " + model.FullManagerName);
        // The contact line shows phone and email together, or whichever one is present. It is
        // omitted when both are blank or whitespace.
        if(!string.IsNullOrWhiteSpace(model.ManagerPhoneNumber) && !string.IsNullOrWhiteSpace(model.ManagerEmail))
            messageBuilder.AppendLine("Тел. " + model.ManagerPhoneNumber + ", e-mail: " + model.ManagerEmail); 
        else if (!string.IsNullOrWhiteSpace(model.ManagerPhoneNumber))
            messageBuilder.AppendLine("Тел. " + model.ManagerPhoneNumber); 
        else if (!string.IsNullOrWhiteSpace(model.ManagerEmail))
            messageBuilder.AppendLine("E-mail: " + model.ManagerEmail);
        messageBuilder.AppendLine();
        messageBuilder.AppendLine("Письмо подготовлено и направлено посредством программного продукта «Помощник арбитражного управляющего».");
        messageBuilder.AppendLine();
        messageBuilder.AppendLine("Если Вы НЕ желаете получать подобные письма в будущем, пожалуйста, напишите на адрес производителя программного продукта: support@software-vendor.example.");
        return messageBuilder.ToString();
    }

    private string GetSubject(string fullDebtorName, string verdictNumber)
    {
        // The trimmed name needs at least two space-separated words, or splittedNames[1] throws.
        // Words pass to ShortName as (second, third, first): "A B C" gives ShortName("B", "C",
        // "A"). A two-word name leaves the third null, and words beyond three are ignored.
        var debtorNames = new string[3];
        var splittedNames = fullDebtorName.Trim().Split(' ');
        debtorNames[0] = splittedNames[0];
        debtorNames[1] = splittedNames[1];
        if (splittedNames.Length == 3)
            debtorNames[2] = splittedNames[2];
        var shortName = StringUtils.ShortName(debtorNames[1], debtorNames[2], debtorNames[0]);
        return $"Отчет АУ. по № {verdictNumber}. гр. {shortName}";
    }

    public void OpenDebtorProps(int reportIndex, IWin32Window owner)
    {
        var report = _reports[reportIndex];
        _bridge.OpenDebtorProps(report.ManProcId, owner);
    }

    public void OpenManagerProps(int reportIndex, IWin32Window owner)
    {
        var report = _reports[reportIndex];
        _bridge.OpenManagerProps(report.ManagerId, owner);
    }

    public void UpdateCreditorEmail(Guid creditorId, string email)
    {
        _dao.UpdateCreditorEmail(creditorId, email);
    }

    public void UpdateManagerEmail(int reportIndex, string email)
    {
        var managerId = _reports[reportIndex].ManagerId;
        _dao.UpdateManagerEmail(managerId, email);
    }

    /// <summary>
    /// Returns false for the handled failures (no stored file, failed PDF conversion, an error from
    /// the send service), and each one is also written to the error log. Any other exception,
    /// including a manager without email, is logged, recorded as a system error and rethrown to the
    /// caller.
    /// </summary>
    public bool SentSingleReportToCreditors(int reportIndex, List<SentReportCreditor> creditors)
    {
        bool result = true;
        var report = _reports[reportIndex];
        var debtorProcedureName = report.DebtorName + " (" + report.ProcedureShortName + ")";
        var folderPath = _bridge.GetProcedureFolderPath(report.ManProcId);
        var tempFilePath = Path.Combine(folderPath, "_temp.doc");
        try
        {
            InitWordApp();

            var reportPath = GetReportPathInStorage(report);
            _bridge.ProgressFormShowMessage("Начали подготовку отчета по процедуре " + debtorProcedureName);
            // GetReportPathInStorage returns an empty path for reports in Stored status, so those
            // stop here along with reports whose file is missing.
            if (string.IsNullOrEmpty(reportPath) || !File.Exists(reportPath))
            {
                _bridge.ProgressFormShowMessage(
                    "По процедуре " + debtorProcedureName + " нет отчета в файловом хранилище, дальнейшая отправка невозможна...");
                _sendingErrorsBuilder
                    .AppendLine("Ошибка при отправке отчёта по процедуре " + debtorProcedureName +
                                ": нет отчета в файловом хранилище")
                    .AppendLine();
                return false;
            }
            _bridge.ProgressFormShowMessage("Переводим отчет по процедуре " + debtorProcedureName + " в формат PDF...");
            // The copy throws if _temp.doc already exists, because overwriting is not requested.
            // The finally block removes it after each attempt, so the next call starts clear.
            File.Copy(reportPath, tempFilePath);
            // For statuses above Ready, the copy's attributes are reset to Normal, which clears
            // flags such as read-only that the copy may carry from the stored file.
            if (report.Status > ReportStatus.Ready)
                File.SetAttributes(tempFilePath, FileAttributes.Normal);
            // Conversion reuses the shared Word instance, and a null or empty path counts as
            // failure.
            var pdfPath = _bridge.ConvertReportToPdf(tempFilePath, _wordApp);
            if (string.IsNullOrEmpty(pdfPath))
            {
                _bridge.ProgressFormShowMessage(
                    "Не удалось конвертировать отчет по процедуре " + debtorProcedureName + " в формат PDF, дальнейшая отправка невозможна...");
                _sendingErrorsBuilder
                    .AppendLine("Ошибка при отправке отчёта по процедуре " + debtorProcedureName +
                                ": не удалость конвертировать отчет по процедуре в формат PDF")
                    .AppendLine();
                return false;
            }

            _bridge.ProgressFormShowMessage("Начинаем собирать данные по отчету для отправки кредиторам");
            var messageModel = _dao.GetMessageModel(report.ManProcId);
            var model = new CreditorSentModel
            {
                Subject = GetSubject(messageModel.FullDebtorName, messageModel.VerdictNumber),
                Message = PrepareMessageText(messageModel, creditors),
                Creditors = creditors,
                Document = File.ReadAllBytes(pdfPath),
                DocumentName = report.FileName,
                DebtorFullName = messageModel.FullDebtorName,
                DebtorINN = report.INN,
                ManagerInfo = GetManagerModel(report.ManagerId, report.ManProcId)
            };
            // An empty manager email throws here, so the catch below logs the error and records a
            // system error instead of sending.
            if(string.IsNullOrEmpty(model.ManagerInfo.Email))
                throw new Exception("Неподходящая электронная почта АУ");

            _bridge.ProgressFormShowMessage("Закончили сбор данных, начинаем отправку отчета кредиторам");
            // A non-empty string from the bridge is the service's error text, and null or empty
            // means the send went through.
            var errorMessage = _bridge.SentReportByRSEM(model);
            if (!string.IsNullOrEmpty(errorMessage))
            {
                _bridge.ProgressFormShowMessage("ОШИБКА при отправке отчета по процедуре " + debtorProcedureName + ": " + errorMessage);
                _sendingErrorsBuilder.AppendLine("Ошибка при отправке отчёта по процедуре " + debtorProcedureName);
                _sendingErrorsBuilder.AppendLine("Пояснение сервиса: "+errorMessage).AppendLine();
                return false;
            }
            _bridge.ProgressFormShowMessage("Отправили отчет кредиторам, обновляем статус...");
            // Only after a successful send is the PDF copied next to the stored report as
            // FileName.pdf, overwriting any earlier one, and the converter's output deleted. A
            // failure before this point leaves the report unmarked.
            var folder = Path.Combine(_bridge.GetProcedureFolderPath(report.ManProcId), AMAFileStorage.Report.GetFolderName());
            var destPath = Path.Combine(folder, report.FileName+".pdf");
            File.Copy(pdfPath, destPath, true);
            File.Delete(pdfPath);
            // PeriodEndDate must have a value here, since reading Value on an empty nullable
            // throws and lands in the catch after the email was already sent.
            _dao.SetReportSendedToCreditors(report.ManProcId, report.PeriodEndDate.Value);
        }
        catch (Exception ex)
        {
            // The temporary copy is removed here and again in the finally block, which covers the
            // early return paths above.
            if(File.Exists(tempFilePath)) File.Delete(tempFilePath);
            _log.Error("Произошла ошибка при отправке отчета по процедуре " + debtorProcedureName + " кредиторам", ex);
            _sendingErrorsBuilder.AppendLine("Ошибка при отправке по процедуре " + debtorProcedureName + ": системная ошибка");
            result = false;
            throw;
        }
        finally
        {
            if (File.Exists(tempFilePath)) File.Delete(tempFilePath);
        }
        return result;
    }

    /// <summary>
    /// Sends reports from startReportIndex to the end of the list. A report with no valid-email
    /// creditor is skipped, and an exception from one report is logged and skipped so the rest
    /// still go. Only an exception outside the per-report handling reaches the outer catch, which
    /// logs it and rethrows.
    /// </summary>
    public bool SentAllReportsToCreditors(int startReportIndex)
    {
        bool result = true;
        try
        {
            InitWordApp();
            // Estimates start from an assumed 10 seconds per report. This value stays as the first
            // sample in workTimes, so it keeps weighing on the running average.
            var secondsPerReport = 10d;
            var stopWatch = new Stopwatch();
            var workTimes = new List<double> { secondsPerReport };
            // With 5 reports and startReportIndex 0 this gives 4, so the first estimate shown is
            // 40 seconds.
            var leftReports = _reports.Count - (startReportIndex + 1);
            int handledReports = 0;
            var currentTime = DateTime.Now.TimeOfDay;
            var needTimeSpan = TimeSpan.FromSeconds(secondsPerReport * leftReports);
            var endTime = currentTime.Add(needTimeSpan);
            _bridge.ProgressFormUpdateActivityInfo(needTimeSpan.ToString("hh\\:mm\\:ss"), endTime.ToString("hh\\:mm\\:ss"), 0);
            for (var i = startReportIndex; i < _reports.Count; i++)
            {
                var report = _reports[i];
                try
                {
                    stopWatch.Start();
                    var creditors = _dao.GetCreditorsByProcedure(report.ManProcId).Where(c => c.IsValidEmail);
                    if (!creditors.Any())
                    {
                        _bridge.ProgressFormShowMessage("По отчету " + report.DebtorName + " (" + report.ProcedureShortName + ") не было найдено кредиторов с корректными email, он будет пропущен...");
                        // continue still runs the finally block, so skipped reports count toward
                        // progress and the time average.
                        continue;
                    }

                    SentSingleReportToCreditors(i, creditors.ToList());
                }
                catch (Exception ex)
                {
                    _log.Error("При отправке отчета " + report.DebtorName + " (" + report.ProcedureShortName + ") произошла ошибка, он будет пропущен.", ex);
                    _bridge.ProgressFormShowMessage("При отправке отчета " + report.DebtorName + " (" + report.ProcedureShortName + ") произошла ошибка, он будет пропущен...");
                    continue;
                }
                finally
                {
                    // Integer division cuts elapsed time to whole seconds, so 4.7 s becomes 4.
                    var workTime = stopWatch.ElapsedMilliseconds/1000;
                    workTimes.Add(workTime);
                    // The average covers all samples, including the initial 10: after one 4-second
                    // report it is (10 + 4) / 2 = 7.
                    secondsPerReport = workTimes.Sum() / workTimes.Count;
                    leftReports--;
                    handledReports++;
                    // Percent is measured against the whole list, so with 4 reports, 1 handled
                    // gives 25.
                    var percentComplete = handledReports * 100d / _reports.Count;
                    needTimeSpan = TimeSpan.FromSeconds(secondsPerReport * leftReports);
                    // The end time is the run's start time plus the average times the whole list
                    // size: 5 reports at 7 s give 35 s after the start.
                    endTime = TimeSpan.FromSeconds(_reports.Count * secondsPerReport).Add(currentTime);
                   _bridge.ProgressFormUpdateActivityInfo(needTimeSpan.ToString("hh\\:mm\\:ss"), endTime.ToString("hh\\:mm\\:ss"),
                        (int)Math.Round(percentComplete));
                    // Reset zeroes the stopwatch so the next iteration's Start measures only that
                    // report.
                    stopWatch.Reset();
                }
            }
        }
        catch (Exception ex)
        {
            _log.Error("Произошла критическая ошибка при отправке нескольких отчетов", ex);
            throw;
        }

        return result;
    }

    /// <summary>
    /// Creates Word through its COM ProgID, hidden, on the first call only; later calls reuse the
    /// same instance.
    /// </summary>
    private void InitWordApp()
    {
        if (_wordApp == null)
        {
            _bridge.ProgressFormShowMessage("Создаем объект Word...");
            _wordApp = (Application)Microsoft.VisualBasic.Interaction.CreateObject("Word.Application");
            _wordApp.Visible = false;
        }
    }

    /// <summary>
    /// Stored status yields an empty path. Any other status points at FileName.doc in the
    /// procedure's report folder, whether or not that file exists.
    /// </summary>
    private string GetReportPathInStorage(Report report)
    {
        var result = string.Empty;
        if (report.Status == ReportStatus.Stored)
            return result;
        var folder = Path.Combine(_bridge.GetProcedureFolderPath(report.ManProcId), AMAFileStorage.Report.GetFolderName());
        result = Path.Combine(folder, report.FileName + ".doc");
        return result;
    }

    public void ShowMessage(string message,  bool isError, IWin32Window owner)
    {
        if (isError)
            Alert.Error(owner, message);
        else
            Alert.Info(owner, message);
    }
    public bool AlertYesNo(string message, IWin32Window owner)
    {
        return _bridge.AlertYesNo(message, owner);
    }

    public bool GetSupportIsActive()
    {
        return _bridge.GetSupportIsActive();
    }

    public void ShowInactiveSupportWarning(IWin32Window window)
    {
        _bridge.ShowInactiveSupportWarning(window);
    }

    /// <summary>
    /// Returns everything the send calls have recorded so far, in the order it was appended.
    /// </summary>
    public string GetErrorsLogs()
    {
        return _sendingErrorsBuilder.ToString();
    }

    #region IDisposable
    /// <summary>
    /// Quits Word without save options and releases the COM reference. If no send ever ran, no Word
    /// instance exists and nothing happens.
    /// </summary>
    public void Dispose()
    {
        if (_wordApp != null)
        {
            _wordApp.Quit(System.Type.Missing, System.Type.Missing, System.Type.Missing);
            Marshal.ReleaseComObject(_wordApp);
        }
    }
    #endregion

    public void ProgressFormClose()
    {
        _bridge.ProgressFormClose();
    }

    /// <summary>
    /// Opens the progress form that receives the messages and activity updates from the send
    /// methods, with a fixed title and first line.
    /// </summary>
    public void ProgressFormStart(bool withProgressBar, IWin32Window owner)
    {
        _bridge.ProgressFormStart("Отправка отчетов АУ электронной почтой в адрес кредиторов", "Запускаем процесс отправки...", withProgressBar, false, owner);
    }
}
