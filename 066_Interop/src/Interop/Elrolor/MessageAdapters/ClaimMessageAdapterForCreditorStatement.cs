using System;

using OBVEVO.Data;

using Interop.Elrolor.Controller.CreditorClaim;
using Interop.Elrolor.Model;
using Interop.Elrolor.Model.CreditorClaim;

namespace Interop.Elrolor.MessageAdapters
{
    /// <summary>
    /// Адаптер для уведомления о получении требования кредитора по одному заявлению кредитора.
    /// </summary>
    public class ClaimMessageAdapterForCreditorStatement : BaseMessageAdapter
    {
        /// <summary>
        /// Требование из заявления кредитора.
        /// </summary>
        public CreditorClaimInfo Claim { get; set; }

        public ClaimMessageAdapterForCreditorStatement(ManagerProcedureDS.ManagerProcedureRow manProcRow
            , ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow
            , MessageType messageType, CreditorClaimInfo claim)
            : base(messageType, manProcRow, managerRow, debtorRow, ArbitralDecreeType.None, null)
        {
            Claim = claim;
        }

        /// <summary>
        /// Only the receipt notice is built from a single claim; any other type throws when the
        /// text is asked for.
        /// </summary>
        public override string GetMessageText()
        {
            if (MessageType == MessageType.ReceivingCreditorDemand2)
                return ReceivingClaimMessageControllerForClaimStatement.GetReceivingClaimMessageText(EfrsbMessageSettingsInfo, ManProcRow, ManagerRow, Claim);

            throw new NotImplementedException();
        }
    }
}
