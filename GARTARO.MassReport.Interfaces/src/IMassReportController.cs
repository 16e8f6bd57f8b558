using System;
using System.Collections.Generic;
using System.Windows.Forms;
using OBVEVO.Domain.MassReport;
using OBVEVO.Domain.MassReport.Settings;

namespace GARTARO.MassReport.Interfaces
{
    /// <summary>
    /// The mass report's logic as its window (FormMassReport) uses it.
    /// </summary>
    public interface IMassReportController
    {
        Guid UserId { get; }
        bool AlertYesNo(IWin32Window owner, string message);
        bool? AlertYesNoCancel(IWin32Window owner, string message);
        void ShowMessage(IWin32Window owner, string message);
        void CatchAction(MassReportAction action, IWin32Window owner = null);
        bool CheckNetworkFileStorageAccess();
        Report GetByManProcId(Guid manProcId);
        MassReportContent GetContent();
        string GetCurrentManagerSign();
        string GetCurrentReportPreviewOptionsJson();
        string GetCurrentSectionSettingsJson();
        List<Report> GetFilteredReportList(MassReportFiltering filterProps);
        IEnumerable<Guid> GetGuidsWithRecordInReportTable(DateTime periodEndDate);
        IWin32Window GetProgressForm();
        string GetReportFullPath(Guid manProcId, string fileName);
        List<Report> GetReportsForPrint(List<Report> reportList);
        bool GetSupportIsActive();
        bool HaveBackgroundTasks();
        List<Report> MakeReports(MassReportAction action);
        bool OpenAttachedDocsForm(Report report, IWin32Window owner);
        void OpenDocSignForm(Guid manProcId);
        void OpenFormBackgroundTasks(IWin32Window owner = null);
        void OpenPacketReportsForm(IWin32Window owner);
        void OpenReport(Report report, IWin32Window owner);
        void OpenReportFolder(Guid manProcId, string fileName, IWin32Window owner);
        void OpenReportSentCreditorsForm(List<Report> reports, IWin32Window owner);
        SplitGenerationModel OpenSplitGenerationSettingsForm(int procedureCount, IWin32Window owner);
        void PrepareDocumentsForMyArbitr(Guid manProcId);
        GenerationReport PrepareReportData(Report report);
        GenerationReport PrepareReportDataWithValidation(MassReportAction action, IWin32Window owner);
        bool PrintReport(PrintParams printParams, object wordObject);
        void ProgressFormStart(string formTitle, string messageText, bool isFormCancellable = true, IWin32Window owner = null);
        void ProgressFormClose();
        void ProgressFormShowMessage(string messageText);
        void SendStatisticToDatamart(int statisticNumber);
        void SendStatusChangeStatistic(ReportStatus status);
        void ShowInactiveSupportWarning(IWin32Window window);
        void UpdateReports(List<Report> updatedReports);
    }
}
