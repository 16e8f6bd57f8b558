using System;
using System.Windows.Forms;
using OBVEVO.Domain.ManagerProcedure;

namespace GARTARO.ProcedureStatus.Interfaces
{
    /// <summary>
    /// What the procedure status form asks of its controller.
    /// </summary>
    public interface IProcedureStatusController
    {
        /// <summary>
        /// The completion data of the procedure with its EFRSB text, or null when the procedure is missing.
        /// </summary>
        ManagerProcedureFinishModel GetProcedureFinishInfo(Guid manProcId, bool isRD);

        string PrepareEfrsbMessage(ManagerProcedureFinishModel model, bool isRd);

        string OpenEfrsbMessageDataForm(ManagerProcedureFinishModel model, bool isRD, IWin32Window owner);

        void SaveProcedureFinishData(ManagerProcedureFinishModel model, bool isRd);

        void SendStatistic(int markNumber);
    }
}
