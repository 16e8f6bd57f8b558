using System;
using System.Collections.Generic;
using System.Windows.Forms;
using OBVEVO.Domain.MassReport.PacketReport;

namespace GARTARO.MassReport.Interfaces.PacketReports
{
    /// <summary>
    /// Saved reports of all procedures (table Report), for saving them as one packet.
    /// </summary>
    public interface IPacketReportsDAO
    {
        IEnumerable<PacketReport> GetAllReports(Guid managerId = new Guid());
    }

    /// <summary>
    /// What saving a packet of reports needs from the program: folders, Word and the progress window
    /// (implemented by the program's ReportsBridge).
    /// </summary>
    public interface IPacketReportsBridge
    {
        void ConvertReportToPdf(string sourcePath, string targetPath, object wordApp);
        string GetReportFolderPath(Guid procedureId);
        void SendStatisticToDatamart(int section);
        object CreateWordApp();
        void ProgressFormStart(string caption, string message, IWin32Window owner, bool firstFlag, bool secondFlag);
        void ProgressFormClose();
        void ProgressFormShowMessage(string message);
        void ProgressFormUpdateActivityInfo(string activity, string message, int progress);
    }

    /// <summary>
    /// The packet-saving logic as its window (FormPacketReports) uses it.
    /// </summary>
    public interface IPacketReportsController
    {
        PacketReportContent GetContent();
        List<PacketReport> GetFilteredList(PacketReportFiltering filters);
        void ShowWarning(string message, IWin32Window owner);
        void OpenReportsFolder();
        string SaveReportPacket(List<PacketReport> reports);
        string GetMessageForReportsWithoutFileInFS(List<PacketReport> reports);
        void SendStatisticToDatamart(int markNumber);
        void ProgressFormStart(string title, string initMessage, IWin32Window owner, bool cancellable = true, bool withProgressBar = true);
        void ProgressFormClose();
        void ProgressFormShowMessage(string message);
    }

    /// <summary>
    /// The packet-saving window as its factory hands it out.
    /// </summary>
    public interface IPacketReportsExternal : IDisposable
    {
        DialogResult ShowDialog(IWin32Window owner);
    }
}
