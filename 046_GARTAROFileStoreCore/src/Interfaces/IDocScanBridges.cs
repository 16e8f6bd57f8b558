using OBVEVO.Domain.DocumentScans;
using System;

namespace GARTARO.FileStore.Core.Interfaces
{
    /// <summary>
    /// What the host program supplies for the manager's document scans: the folder, the stored
    /// list and usage statistics.
    /// </summary>
    public interface IManagerDocScanBridge
    {
        string GetManagerFolderPath(Guid managerId);

        DocumentScanList GetManagerDocumentScanList(Guid managerId);

        void SaveManagerDocumentScanList(Guid managerId, DocumentScanList documentScanList);

        string GetCurrentFMPath();

        void SendStatisticsAddPassport();

        void SendStatisticsAddINN();

        void SendStatisticsAddSNILS();
    }

    /// <summary>
    /// What the host program supplies for the debtor's document scans.
    /// </summary>
    public interface IDebtorDocScanBridge
    {
        string GetDebtorFolderPath(Guid debtorId, Guid managerId);

        DocumentScanList GetDebtorDocumentScanList(Guid debtorId);

        void SaveDebtorDocumentScanList(Guid debtorId, DocumentScanList documentScanList);

        string GetCurrentFMPath();

        void SendStatisticsAddPassport();

        void SendStatisticsAddINN();

        void SendStatisticsAddSNILS();
    }
}
