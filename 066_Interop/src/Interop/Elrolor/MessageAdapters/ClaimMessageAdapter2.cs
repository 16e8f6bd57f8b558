using System.Collections.Generic;

using OBVEVO.Data;

using Interop.Elrolor.Controller.CreditorClaim;
using Interop.Elrolor.Model;
using Interop.Elrolor.Model.CreditorClaim;

namespace Interop.Elrolor.MessageAdapters
{
    /// <summary>
    /// Адаптер для уведомления о получении требований нескольких кредиторов, сгруппированных по кредитору.
    /// </summary>
    public class ClaimMessageAdapter2 : BaseMessageAdapter
    {
        /// <summary>
        /// Требования кредиторов, сгруппированные по кредитору.
        /// </summary>
        public Dictionary<string, List<CreditorClaimInfo>> CreditorClaims { get; set; }

        public ClaimMessageAdapter2(ManagerProcedureDS.ManagerProcedureRow manProcRow
            , ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow
            , MessageType messageType, Dictionary<string, List<CreditorClaimInfo>> creditorClaims)
            : base(messageType, manProcRow, managerRow, debtorRow, ArbitralDecreeType.None, null)
        {
            CreditorClaims = creditorClaims;
        }

        public override string GetMessageText()
            => ReceivingClaimMessageController.GetReceivingClaimMessageText(EfrsbMessageSettingsInfo, ManProcRow, ManagerRow, CreditorClaims);
    }
}
