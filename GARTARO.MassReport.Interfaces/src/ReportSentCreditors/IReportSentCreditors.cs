using System;
using System.Collections.Generic;
using System.Windows.Forms;
using OBVEVO.Domain.MassReport.CreditorSent;

namespace GARTARO.MassReport.Interfaces.ReportSentCreditors
{
    /// <summary>
    /// Managers, creditors and their e-mail addresses for sending reports to creditors.
    /// </summary>
    public interface IReportSentCreditorsDAO
    {
        SentManagerShortInfo GetManagerInfo(Guid manProcId);
        CreditorMessageModel GetMessageModel(Guid manProcId);
        List<SentReportCreditor> GetCreditorsByProcedure(Guid manProcId);
        void SetReportSendedToCreditors(Guid manProcId, DateTime periodEndDate);
        void UpdateCreditorEmail(Guid creditorId, string email);
        void UpdateManagerEmail(Guid managerId, string email);
    }

    /// <summary>
    /// What sending reports to creditors needs from the program: folders, PDF, the e-mail module,
    /// card windows, dialogs and the progress window (implemented by the program's ReportSentCreditorsBridge).
    /// </summary>
    public interface IReportSentCreditortsBridge
    {
        void OpenDebtorProps(Guid debtorId, IWin32Window owner);
        void OpenManagerProps(Guid managerId, IWin32Window owner);
        string ConvertReportToPdf(string sourcePath, object wordApplication);
        string GetProcedureFolderPath(Guid procedureId);
        string SentReportByRSEM(CreditorSentModel model);
        bool GetSupportIsActive();
        void ShowInactiveSupportWarning(IWin32Window owner);
        bool AlertYesNo(string message, IWin32Window owner);
        void ProgressFormStart(string caption, string message, bool waitMode, bool hideCollapse = true, IWin32Window parent = null);
        void ProgressFormClose();
        void ProgressFormShowMessage(string message);
        void ProgressFormUpdateActivityInfo(string activity, string details, int progressValue);
    }

    /// <summary>
    /// Sending the reports to creditors by e-mail, as its window uses it.
    /// </summary>
    public interface IReportSentCreditorsController
    {
        CreditorSentContent GetContentByReportIndex(int reportIndex);
        List<string> GetManagersWithoutEmail(int startReportIndex);
        string GetCreditorsWithInvalidEmailMessage(int startReportIndex);
        List<string> GetManagersWithoutSign(int startReportIndex);
        string GetNewMessage(int reportIndex, List<SentReportCreditor> creditors);
        void OpenDebtorProps(int reportIndex, IWin32Window owner);
        void OpenManagerProps(int reportIndex, IWin32Window owner);
        void UpdateCreditorEmail(Guid creditorId, string email);
        void UpdateManagerEmail(int reportIndex, string email);
        bool SentSingleReportToCreditors(int reportIndex, List<SentReportCreditor> creditors);
        bool SentAllReportsToCreditors(int startReportIndex);
        void ShowMessage(string message, bool isError, IWin32Window owner);
        bool AlertYesNo(string message, IWin32Window owner);
        bool GetSupportIsActive();
        void ShowInactiveSupportWarning(IWin32Window window);
        string GetErrorsLogs();
        void ProgressFormClose();
        void ProgressFormStart(bool withProgressBar, IWin32Window owner);
    }
}
