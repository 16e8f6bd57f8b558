/*
 * Builds message text about persons brought to subsidiary liability from the procedure, manager
 * and debtor rows plus a list of SubsidiaryInfo entries. GetMessageText selects the generator by
 * MessageType and passes each one the EfrsbMessageSettingsInfo held by the base adapter. For any
 * other type it falls back to the declaration message.
 */
using System.Collections.Generic;

using OBVEVO.Data;
using OBVEVO.Domain.Procedures;

using Interop.Elrolor.Controller;
using Interop.Elrolor.Model;
using Interop.Elrolor.Controller.Subsidiary;

namespace Interop.Elrolor.MessageAdapters
{
    /// <summary>
    /// Адаптер для сообщений о привлечении субсиариров.
    /// </summary>
    public class SubsidiaryMessageAdapter : BaseMessageAdapter
    {
        /// <summary>
        /// Список привлекаемых/привлеченных субсидиариев.
        /// </summary>
        public List<SubsidiaryInfo> SubsidiaryList { get; set; }

        /// <summary>
        /// Конструктор.
        /// </summary>
        /// <param name="messageType">Тип сообщения.</param>
        /// <param name="manProcRow">Строка процедуры банкротства.</param>
        /// <param name="managerRow">Строка с данными арбитражного управляющего.</param>
        /// <param name="debtorRow">Строка с данными банкротьа дебитора.</param>
        /// <param name="subsidiaryList">Список привлекаемых/привлеченных субсидиариев.</param>
        public SubsidiaryMessageAdapter(
            MessageType messageType
            , ManagerProcedureDS.ManagerProcedureRow manProcRow
            , ManagerDS.ManagerRow managerRow
            , DeptorDS.DeptorRow debtorRow
            , List<SubsidiaryInfo> subsidiaryList)
            : base(messageType, manProcRow, managerRow, debtorRow, ArbitralDecreeType.None, null)
        {
            // The list is stored by reference and passed unchanged to whichever generator
            // GetMessageText picks.
            SubsidiaryList = subsidiaryList;
        }

        /// <summary>
        /// Обертка для вызова функционала по подготовке и отправке сообщения ЕФРСБ.
        /// </summary>
        public override string GetMessageText()
        {
            // Four message types have dedicated generators; the last one lives in
            // SubsidiaryController rather than MessageTextGenerationController.
            switch (MessageType)
            {
                // The declaration message; the same method is also the fallback below.
                case MessageType.PersonResponsibilityDeclaration:
                    return MessageTextGenerationController.GetDeclarationPersonSusidiaryMessage(EfrsbMessageSettingsInfo, ManProcRow, ManagerRow, DebtorRow, SubsidiaryList);

                case MessageType.PersonResponsibilityResult:
                    return MessageTextGenerationController.GetActPersonSubsidiaryMessage(EfrsbMessageSettingsInfo, ManProcRow, ManagerRow, DebtorRow, SubsidiaryList);

                // The initial and the changed creditor-choice messages go to different
                // controllers, though both receive identical arguments.
                case MessageType.CreditorChoiceRightSubsidiary:
                    return MessageTextGenerationController.GetCreditorChoiceRightSubsidiaryMessage(EfrsbMessageSettingsInfo, ManProcRow, ManagerRow, DebtorRow, SubsidiaryList);

                case MessageType.ChangeCreditorChoiceRightSubsidiary:
                    return SubsidiaryController.GetChangeCreditorChoiceRightSubsidiaryMessage(EfrsbMessageSettingsInfo, ManProcRow, ManagerRow, DebtorRow, SubsidiaryList);
            }

            // Any other MessageType, for example one meant for another adapter, yields the
            // declaration text instead of failing.
            return MessageTextGenerationController.GetDeclarationPersonSusidiaryMessage(EfrsbMessageSettingsInfo, ManProcRow, ManagerRow, DebtorRow, SubsidiaryList);
        }
    }
}
