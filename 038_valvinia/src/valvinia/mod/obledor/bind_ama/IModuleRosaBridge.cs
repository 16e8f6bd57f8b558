/*
 * Declares what a module calls through this interface: scan bridges for manager and debtor
 * documents, a court document form, editing of manager, debtor and procedure records returning
 * data rows, sending a letter by service, showing a message and a flag for active support.
 */
using GARTARO.FileStore.Core.Interfaces;
using System;

namespace valvinia.mod.obledor.bind_ama
{
    public interface IModuleRosaBridge
    {
        IManagerDocScanBridge GetManagerDocScanBridge();

        IDebtorDocScanBridge GetDebtorPassportScanBridge();

        void OpenCourtDocumentForm(Guid manprocId, Guid managerId);

        OBVEVO.Data.ManagerDS.ManagerRow EditManager(Guid managerId);

        OBVEVO.Data.DeptorDS.DeptorRow EditDeptor(Guid manprocId, string tabName = null);

        OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow EditProcedure(Guid manprocId);

        void SendByService(OBVEVO.Domain.Mails.EmailLetterModel letter);

        void ShowMessage(string message);

        bool SupportIsActive { get; }
    }
}
