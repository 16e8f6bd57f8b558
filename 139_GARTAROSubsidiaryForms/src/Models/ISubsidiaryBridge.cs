using Interop.Datamart;
using GARTARO.Subsidiary.Data;
using System;
using System.Collections.Generic;

namespace GARTARO.Subsidiary.Forms.Models
{
    /// <summary>
    /// Tabs of the subsidiary-liability view.
    /// </summary>
    public enum SubsidiaryTabs
    {
        /// <summary>
        /// вкладка с информацией о КДЛ
        /// </summary>
        ControlPerson,
        /// <summary>
        /// вкладка с информацией о нарушениях
        /// </summary>
        Violation,
        /// <summary>
        /// вкладка с информацией о привлечениях
        /// </summary>
        Prosecution
    }
    /// <summary>
    /// Host-application services that the subsidiary-liability controllers call into.
    /// </summary>
    public interface ISubsidiaryBridge
    {
        /// <summary>
        /// Открытие окна с формой
        ///  заявления о привлечении КДЛ к субсидиарной ответственности
        /// </summary>
        void OpenDocumentForm(Guid manProcId, System.Windows.Forms.Form owner);

        /// <summary>
        /// Returns null when the user makes no change; the caller then saves nothing.
        /// </summary>
        OBVEVO.Domain.Procedures.SubsidiaryInfo OpenOldSubsidiaryForm(Guid manprocId, OBVEVO.Domain.Procedures.SubsidiaryInfo subsidiaryInfo, System.Windows.Forms.Form owner);

        string GetLicenseToken();
        bool GetSupportIsActive();
        void ShowActivateSupportForm();
        bool GetIsTrial();
        void OpenPacketRequest(Guid manProcID, System.Windows.Forms.Form owner);

        void SetProcedureDeclarationDateByDialog(Guid manProcId, System.Windows.Forms.Form owner);
        void SendDatamartStatistic(DMStatisticSections section);

        bool HasMimelioSubscription();

        void StartLoadControlPersons(Guid manprocId, System.Windows.Forms.IWin32Window parentDialog);

        Dictionary<string, string> GetRegions();
        /// <summary>
        /// Полный путь к файловой папке процедуры банкротства
        /// </summary>
        string GetFSManProcDir(Guid manProcId);

        /// <summary>
        /// Called through Control.Invoke from a worker task, so it runs on the UI thread; isSaveFM
        /// asks for the document to be saved to file storage.
        /// </summary>
        void GenerateSubsidiaryLiabilityStatement(Guid manprocId, ProsecutionFull prosecution, bool isSaveFM, System.Windows.Forms.IWin32Window formOwner);

        void OpenSubsidiaryLiabilityStatementByFormActionProps(Guid manProcId, System.Windows.Forms.Form owner);
    }
}
