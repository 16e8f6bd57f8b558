using System;
using Interop.Datamart;

namespace GARTARO.Data.CS.FedresursMessages.Interfaces
{
    /// <summary>
    /// What the message preparation window needs from the main program (its PrepareBridge and
    /// FedresursMessagePrepareBridge): the debtor, manager, procedure and court property dialogs,
    /// opened on a tab or on the first one, each returning the confirmed data as JSON (empty when
    /// cancelled), and the data mart statistics.
    /// </summary>
    public interface IFedresursMessagePrepareBridge
    {
        string OpenDebtorProps(Guid manProcId);
        string OpenDebtorProps(Guid manProcId, string tabName);
        string OpenManagerProps(Guid manProcId);
        string OpenManagerProps(Guid manProcId, string tabName);
        string OpenManagerProcedureProps(Guid manProcId, string tabName);
        string OpenCourtContactProps(Guid manProcId, string tabName);
        void SendDatamartStatistic(DMStatisticSections section);
    }
}
