/*
 * Builds the text of creditor, committee, worker and construction-participant meeting messages for
 * one assembly row. GetMessageText picks a ProcedureMettingController method by MessageType and
 * passes it the procedure, manager, debtor and assembly rows. Creditor meeting agendas also branch
 * on whether the debtor is a physical person and whether the meeting is held in absentia. The base
 * adapter is given ArbitralDecreeType.None and null. AssemblyRow must be set before
 * GetMessageText, since every branch uses it.
 */
using OBVEVO.Data;

using Interop.Elrolor.Controller;
using Interop.Elrolor.Controller.ProcedureMeeting;
using Interop.Elrolor.Model;

namespace Interop.Elrolor.MessageAdapters
{
    /// <summary>
    /// Адаптер для сообщения о собрании кредиторов.
    /// </summary>
    public class CreditorMeetingMessageAdapter : BaseMessageAdapter
    {
        /// <summary>
        /// Строка собрания кредиторов.
        /// </summary>
        public AssemblyDS.AssemblyRow AssemblyRow { get; set; }

        /// <summary>
        /// Reads is_absentee from the current AssemblyRow on every access, so replacing AssemblyRow
        /// changes which agenda variant is produced.
        /// </summary>
        private bool GetIsAbsentee => AssemblyRow.is_absentee;
        /// <summary>
        /// Chooses between the physical-person and legal-entity absentee agendas; the constructor
        /// defaults it to false, which selects the legal-entity variant.
        /// </summary>
        public bool IsDebtorPhysical { get; set; }

        /// <summary>
        /// Конструктор.
        /// </summary>
        /// <param name="manProcRow">Строка процедуры банкротства.</param>
        /// <param name="managerRow">Строка с данными арбитражного управляющего.</param>
        /// <param name="debtorRow">Строка с данными банкротьа дебитора.</param>
        /// <param name="assemblyRow">Данные с перечнем необходимой для построения сообщения информации</param>
        public CreditorMeetingMessageAdapter(ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow,
            DeptorDS.DeptorRow debtorRow, AssemblyDS.AssemblyRow assemblyRow,
            MessageType messageType, bool isDebtorPhysical = false)
            : base(messageType, manProcRow, managerRow, debtorRow, ArbitralDecreeType.None, null)
        {
            AssemblyRow = assemblyRow;
            IsDebtorPhysical = isDebtorPhysical;
        }

        /// <summary>
        /// Обертка для вызова функционала по подготовке и отправке сообщения ЕФРСБ.
        /// </summary>
        public override string GetMessageText()
        {
            // Types without a case here, Meeting2 among them, end up in the general creditor
            // meeting agenda.
            switch (MessageType)
            {
                case MessageType.Meeting2: return GetCreditorMeetingMessage();
                case MessageType.MeetingResult: return ProcedureMettingController.GetMessageCredClaimResult2(ManProcRow, ManagerRow, DebtorRow, AssemblyRow);
                case MessageType.Committee2: return ProcedureMettingController.GetMessageCommAssembly(ManProcRow, ManagerRow, DebtorRow, AssemblyRow);
                case MessageType.CommitteeResult: return ProcedureMettingController.GetMessageCommAssemblyResult(ManProcRow, ManagerRow, DebtorRow, AssemblyRow);
                // Worker meetings have their own absentee split, handled by GetMessageWorker.
                case MessageType.MeetingWorker2: return GetMessageWorker();
                case MessageType.MeetingWorkerResult: return ProcedureMettingController.GetMessageWorkerAssemblyResult(ManProcRow, ManagerRow, DebtorRow, AssemblyRow);
                case MessageType.MeetingParticipantsBuilding2: return ProcedureMettingController.GetMessageBuilderAssemblyAgenda(ManProcRow, ManagerRow, DebtorRow, AssemblyRow);
                case MessageType.MeetingPartBuildResult: return ProcedureMettingController.GetMessageBuilderAssemblyResult(ManProcRow, ManagerRow, DebtorRow, AssemblyRow);
            }

            // Reached for any MessageType outside the cases above.
            return GetCreditorMeetingMessage();
        }

        /// <summary>
        /// Has four outcomes: a physical-person absentee agenda, a legal-entity absentee agenda,
        /// and in-person meetings, which use GetMessageAgenda2 for both debtor kinds. Example:
        /// IsDebtorPhysical false and is_absentee true gives GetMessageAgendaForAbsentJuradical2.
        /// </summary>
        private string GetCreditorMeetingMessage()
        {
            if (IsDebtorPhysical)
            {
                if (GetIsAbsentee)
                    return ProcedureMettingController.GetMessageAgendaForAbsent2(ManProcRow, ManagerRow, DebtorRow, AssemblyRow);
                else
                    return ProcedureMettingController.GetMessageAgenda2(ManProcRow, ManagerRow, DebtorRow, AssemblyRow);
            }
            else
            {
                if (GetIsAbsentee)
                    return ProcedureMettingController.GetMessageAgendaForAbsentJuradical2(ManProcRow, ManagerRow, DebtorRow, AssemblyRow);
                else
                    return ProcedureMettingController.GetMessageAgenda2(ManProcRow, ManagerRow, DebtorRow, AssemblyRow);
            }
        }

        private string GetMessageWorker()
        {
            // Uses the same split as the creditor agenda but has no debtor-kind check, so only
            // is_absentee decides.
            if (AssemblyRow.is_absentee)
                return ProcedureMettingController.GetMessageWorkerAgendaForAbsent(ManProcRow, ManagerRow, DebtorRow, AssemblyRow);
            else
                return ProcedureMettingController.GetMessageWorkerAgenda(ManProcRow, ManagerRow, DebtorRow, AssemblyRow);
        }
    }
}
