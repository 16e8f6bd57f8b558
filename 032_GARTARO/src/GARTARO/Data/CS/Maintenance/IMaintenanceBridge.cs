using System;
using System.Data;

namespace GARTARO.Data.CS.Maintenance
{
    /// <summary>
    /// What the maintenance run needs from the main program (its MaintenanceBridge): the open
    /// connection, stopping and restarting the exchange and background work, and exporting a procedure.
    /// </summary>
    public interface IMaintenanceBridge
    {
        IDbConnection Connection { get; }
        void CloseAllConnections();
        void StopDataTransfer();
        void StopBackgroundThreads();
        void StartBackgroundThreads();
        void CloseDbConnection();
        void OpenDbConnection();
        int GetActiveConnectionsCount();
        bool ExportProcedure(Guid id, string fname, Action<string, int> onUpdate);
        string GetProcedureFM(Guid manProcId);
        bool IsLicenseOneDebtor();
    }
}
