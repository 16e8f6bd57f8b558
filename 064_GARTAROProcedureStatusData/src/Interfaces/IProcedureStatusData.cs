using System;
using OBVEVO.Domain.ManagerProcedure;

namespace GARTARO.ProcedureStatus.Interfaces
{
    /// <summary>
    /// Data access to the completion results of a procedure (table ManagerProcedureFinish).
    /// </summary>
    public interface IProcedureStatusData
    {
        ManagerProcedureFinishModel GetManagerProcedureFinishById(Guid manProcId);

        void CreateOrUpdateProcedureFinish(ManagerProcedureFinishModel model);

        void DeleteProcedureFinishAndUpdateManagerProcedure(Guid manProcId);
    }
}
