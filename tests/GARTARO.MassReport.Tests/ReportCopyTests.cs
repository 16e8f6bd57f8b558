using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using GARTARO.MassReport.Core.Controllers;
using GARTARO.MassReport.Interfaces.PacketReports;
using GARTARO.MassReport.Interfaces.ReportSentCreditors;
using OBVEVO.Common;
using OBVEVO.Domain.MassReport;
using OBVEVO.Domain.MassReport.CreditorSent;
using OBVEVO.Domain.MassReport.PacketReport;
using Xunit;

/// <summary>
/// Reports are converted to PDF from a temporary copy beside the stored report; the program's bridge (its Word
/// conversion) is played by a class that copies the file.
/// </summary>
public class ReportCopyTests
{
    readonly string _root = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "reportcopy_" + Guid.NewGuid().ToString("N"))).FullName;

    public ReportCopyTests()
    {
        var settings = Directory.CreateDirectory(Path.Combine(_root, "EvvoTo", "AMA")).FullName;
        Environment.SetEnvironmentVariable("APPDATA", _root);
        File.WriteAllText(Path.Combine(settings, "settings.config"), $"<?xml version=\"1.0\" encoding=\"utf-8\"?><Settings><FMPATH>{_root}</FMPATH></Settings>");
        Settings.Instance.Reload();
    }

    class PacketBridge : IPacketReportsBridge
    {
        public string Folder;
        public void ConvertReportToPdf(string sourcePath, string targetPath, object wordApp) => File.Copy(sourcePath, targetPath);
        public string GetReportFolderPath(Guid procedureId) => Folder;
        public void SendStatisticToDatamart(int section) { }
        public object CreateWordApp() => null;
        public void ProgressFormStart(string caption, string message, IWin32Window owner, bool firstFlag, bool secondFlag) { }
        public void ProgressFormClose() { }
        public void ProgressFormShowMessage(string message) { }
        public void ProgressFormUpdateActivityInfo(string activity, string message, int progress) { }
    }

    [Fact]
    public void A_packet_saves_the_report_of_a_procedure_for_each_of_its_creditors()
    {
        var folder = Directory.CreateDirectory(Path.Combine(_root, "Петров")).FullName;
        File.WriteAllText(Path.Combine(folder, "2024_2кв_Петров.doc"), "отчёт");
        var procedure = Guid.NewGuid();
        PacketReport Report(string creditor) => new PacketReport
        {
            ManProcId = procedure, FileName = "2024_2кв_Петров", Status = ReportStatus.Ready, CreditorName = creditor, DebtorName = "Петров И. С."
        };

        var packet = new PacketReportsController(null, new PacketBridge { Folder = folder }, Guid.NewGuid())
            .SaveReportPacket(new List<PacketReport> { Report("ПАО Банк"), Report("ООО Кредит") });

        Assert.Equal(2, Directory.GetFiles(packet, "2024_2кв_Петров.pdf", SearchOption.AllDirectories).Length);
        Assert.False(File.Exists(Path.Combine(folder, "_temp.doc")));
    }

    /// <summary>The program's side of sending; its Word conversion fails (no PDF).</summary>
    class SendBridge : IReportSentCreditortsBridge
    {
        public string Folder;
        public void OpenDebtorProps(Guid debtorId, IWin32Window owner) { }
        public void OpenManagerProps(Guid managerId, IWin32Window owner) { }
        public string ConvertReportToPdf(string sourcePath, object wordApplication) => null;
        public string GetProcedureFolderPath(Guid procedureId) => Folder;
        public string SentReportByRSEM(CreditorSentModel model) => null;
        public bool GetSupportIsActive() => true;
        public void ShowInactiveSupportWarning(IWin32Window owner) { }
        public bool AlertYesNo(string message, IWin32Window owner) => true;
        public void ProgressFormStart(string caption, string message, bool waitMode, bool hideCollapse = true, IWin32Window parent = null) { }
        public void ProgressFormClose() { }
        public void ProgressFormShowMessage(string message) { }
        public void ProgressFormUpdateActivityInfo(string activity, string details, int progressValue) { }
    }

    [Fact]
    public void A_send_that_failed_to_convert_the_report_can_be_retried()
    {
        var folder = Directory.CreateDirectory(Path.Combine(_root, "Сидоров")).FullName;
        File.WriteAllText(Path.Combine(Directory.CreateDirectory(Path.Combine(folder, "Отчеты")).FullName, "2024_2кв_Сидоров.doc"), "отчёт");
        var report = new Report { ManProcId = Guid.NewGuid(), FileName = "2024_2кв_Сидоров", Status = ReportStatus.Approved, DebtorName = "Сидоров С. С." };

        var controller = new ReportSentCreditorsController(new List<Report> { report }, new SendBridge { Folder = folder }, null, null);
        Assert.False(controller.SentSingleReportToCreditors(0, new List<SentReportCreditor>()));
        Assert.False(controller.SentSingleReportToCreditors(0, new List<SentReportCreditor>()));
        Assert.False(File.Exists(Path.Combine(folder, "_temp.doc")));
    }
}
