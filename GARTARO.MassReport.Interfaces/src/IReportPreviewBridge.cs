using System;
using System.Collections.Generic;
using System.Windows.Forms;
using OBVEVO.Domain.MassReport;
using OBVEVO.Domain.MassReport.Settings;

namespace GARTARO.MassReport.Interfaces
{
    /// <summary>
    /// What the mass report needs from the program: report data and files, dialogs, progress window,
    /// statistics and the forms it opens (implemented by the program's ReportPreviewBridge).
    /// </summary>
    public interface IReportPreviewBridge
    {
        void ShowPersonalPreviewReportAU(Guid manProcId, Guid reportId, IWin32Window owner = null);
        bool AlertYesNo(string message, IWin32Window owner);
        bool? AlertYesNoCancel(string message, IWin32Window owner);
        void ShowMessage(string message, IWin32Window owner);
        string GetManagerSign();
        string GetSectionSettings();
        string GetReportPreviewOptions();
        GenerationReport PreparePersonal(Report report);
        GenerationReport PreparePersonalWithValidation(MassReportAction massReportAction, IWin32Window owner = null);
        void FillSignImageCacheData(Guid manProcId, Guid managerId);
        bool GenerationWithConfirm(PrintParams printParams, object lockObject);
        string SetFileName(Guid manProcId);
        bool CreateBackup(Report report);
        void ChangeDocumentEditability(Report report, bool isEditable);
        string GetProcedureFolderPath(Guid manProcId);
        void SendStatusChangeStatistic(ReportStatus status);
        List<Attachment> GetAttachmentsForNewReport(Guid manProcId);
        bool GetSupportIsActive();
        void ShowInactiveSupportWarning(IWin32Window owner);
        bool OpenAttachedDocsForm(Report report, IWin32Window owner);
        SplitGenerationModel OpenSplitGenerationSettingsForm(int reportCount, IWin32Window owner);
        string GeneratePetition(Guid manProcId);
        void OpenDocSignForm(string documentPath);
        void OpenPacketReportsForm(IWin32Window owner);
        void OpenReportSentCreditorsForm(List<Report> reports, IMassReportController massReportController, IWin32Window owner);
        void SendStatisticToDatamart(int section);
        void ProgressFormStart(string caption, string message, bool showProgressBar = true, IWin32Window owner = null);
        void ProgressFormClose();
        void ProgressFormShowMessage(string message);
        IWin32Window GetProgressForm();
        IEnumerable<Guid> GetGuidsWithRecordInReportTable(DateTime sentToAU);
        void OpenFormBackgroundTasks(IWin32Window owner = null);
        bool HaveBackgroundTasks();
    }
}
