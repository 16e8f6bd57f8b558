using System;
using System.Windows.Forms;
using OBVEVO.Domain.ManagerProcedure;

namespace GARTARO.ProcedureStatus.Interfaces
{
    /// <summary>
    /// What the host program supplies to the procedure status controller: the EFRSB text and
    /// message form, the linked EFRSB demand and usage statistics.
    /// </summary>
    public interface IProcedureStatusBridge
    {
        string GetEfrsbText(Guid manProcId, ProcedureFinishStatus status, bool isRd);

        string OpenEfrsbMessageDataForm(ManagerProcedureFinishModel model, bool isRd, IWin32Window owner);

        void CreateOrUpdateEfrsbDemand(ManagerProcedureFinishModel model, bool isRd);

        void DeleteLinkedEfrsbDemand(Guid manProcId);

        void SendStatistic(int markNumber);
    }
}
