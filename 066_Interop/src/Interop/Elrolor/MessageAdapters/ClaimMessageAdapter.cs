using System.Collections.Generic;

using OBVEVO.Data;

using Interop.Elrolor.Controller;
using Interop.Elrolor.Controller.CreditorClaim;
using Interop.Elrolor.Model;
using Interop.Elrolor.Model.CreditorClaim;

namespace Interop.Elrolor.MessageAdapters
{
    /// <summary>
    /// Адаптер для сообщений по требованиям кредиторов.
    /// </summary>
    public class ClaimMessageAdapter : BaseMessageAdapter
    {
        /// <summary>
        /// Перечень требований кредиторов.
        /// </summary>
        public IEnumerable<CreditorClaimInfo> Claims { get; set; }

        /// <summary>
        /// Конструктор.
        /// </summary>
        /// <param name="manProcRow">Строка процедуры банкротства дебитора.</param>
        /// <param name="managerRow">Строка с данными арбитражного управляющего.</param>
        /// <param name="debtorRow">Строка с данными банкротьа дебитора.</param>
        /// <param name="messageType">Тип сообщения.</param>
        /// <param name="claims">Перечень требований кредиторов, информация с которых будет передана в ЕФРСБ.</param>
        public ClaimMessageAdapter(ManagerProcedureDS.ManagerProcedureRow manProcRow
            , ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow
            , MessageType messageType, IEnumerable<CreditorClaimInfo> claims)
            : base(messageType, manProcRow, managerRow, debtorRow, ArbitralDecreeType.None, null)
        {
            // The sequence is kept as given. A lazy sequence is enumerated only when the text is
            // built, not here.
            Claims = claims;
        }

        /// <summary>
        /// Обертка для вызова функционала по подготовке и отправке сообщения ЕФРСБ.
        /// </summary>
        public override string GetMessageText()
        {
            // Only CreditorsDemandRegistered produces the inclusion text. Every other message type
            // falls through to the receiving-claim text, even types unrelated to claims. Neither
            // controller receives DebtorRow.
            if (MessageType == MessageType.CreditorsDemandRegistered)
                return InclusionClaimMessageController.GetInclusionClaimMessageText(EfrsbMessageSettingsInfo, ManProcRow, ManagerRow, Claims);
            else
                return ReceivingClaimMessageController.GetReceivingClaimMessageText(EfrsbMessageSettingsInfo, ManProcRow, ManagerRow, Claims);
        }
    }
}
