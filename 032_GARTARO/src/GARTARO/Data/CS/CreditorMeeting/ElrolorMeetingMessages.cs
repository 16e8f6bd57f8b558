/*
 * Prepares and opens a filled-in form for a set of meeting-related notices: announcements and
 * result messages for creditor meetings, creditor committees, worker meetings and
 * construction-participant meetings. Each public method reloads the manager, the manager-procedure
 * and the debtor by id and stops quietly if IsElrolorMessageAvailable rejects them. It then
 * obtains the message text, usually through a modal FormElrolorMessageEdit, and returns without
 * opening anything if the user cancels. On OK it creates a controller with NewController, runs the
 * static Elrolor setup calls, and writes string values into the controller's ParamsVault under
 * fixed keys. OpenForm receives only a title and an optional owner, never the controller, so every
 * vault key is written before OpenForm is called.
 */
using System;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using OBVEVO.Domain.CreditorMeetings.Agenda;
using OBVEVO.Interop;
using Interop.Elrolor.Controller;
using Interop.Elrolor.MessageAdapters;

namespace GARTARO.Data.CS.CreditorMeeting
{
    /// <summary>
    /// Has no fields. Every call reloads its records by id, so nothing is kept between calls inside
    /// this class.
    /// </summary>
    public static class ElrolorMeetingMessages
    {
        /// <summary>
        /// Older creditor-meeting announcement. A non-empty _messageText is used as the final text,
        /// and no template or dialog is involved. A null or empty value builds the text from an
        /// agenda template and lets the user edit it first.
        /// </summary>
        [Obsolete("Use AssemblyMessage2")]
        public static void AssemblyMessage(AssemblyAdapter curAssembly, Guid managerId, Guid procedureId, Guid debtorId, IWin32Window mainForm = null, string _messageText = null)
        {
            // All three records are loaded before the availability check, because
            // IsElrolorMessageAvailable takes the loaded objects rather than the ids.
            var manager = OBVEVO.Data.BO.ManagerBO.GetById(managerId);
            var manProc = OBVEVO.Data.BO.ManagerProcedureBO.GetById(managerId, procedureId, debtorId);
            var deb = OBVEVO.Data.BO.DeptorBO.GetById(debtorId);
            if (!OBVEVO.Interop.Elrolor.IsElrolorMessageAvailable(manager, manProc, deb))
                return;
            // Only row [0] of each loaded table is read, and only after the availability check has
            // passed.
            var manProcRow = manProc.ManagerProcedure[0];
            var manRow = manager.Manager[0];
            var debRow = deb.Deptor[0];

            // Decides both which controller NewController builds and which agenda template is used
            // below.
            var isPhysical = OBVEVO.Data.BO.DeptorBO.IsPhysical(debRow);

            // The vault is cleared straight after the controller is created, before the debtor and
            // case calls and before any AddData, so nothing written later in this call is wiped.
            var currentController = OBVEVO.Interop.Elrolor.NewController(isPhysical);
            currentController.ParamsVault.ClearVault();

            OBVEVO.Interop.Elrolor.AddDeptorDataToElrolorLib(debtorId, isPhysical, managerId, procedureId);
            OBVEVO.Interop.Elrolor.SetCaseAndInnData(debRow, manProcRow);

            // Starts as the caller's text. It is replaced only when that text is null or empty.
            string elrolorMessage = _messageText;

            if (string.IsNullOrEmpty(_messageText))
            {
                elrolorMessage = string.Empty;
                // Four cases collapse into three templates. A physical absentee meeting uses
                // GetMessageAgendaForAbsent, a non-physical absentee meeting uses
                // GetMessageAgendaForAbsentJuradical, and both in-person cases use
                // GetMessageAgenda. The inner if/else belongs to the outer else.
                if (isPhysical)
                {
                    if (curAssembly.IsAbsentee)
                        elrolorMessage = curAssembly.GetMessageAgendaForAbsent(manProcRow, manRow, debRow, curAssembly.IsRepeatedMeeting);
                    else
                        elrolorMessage = curAssembly.GetMessageAgenda(manProcRow, manRow, debRow, curAssembly.IsRepeatedMeeting);
                }
                else
                    if (curAssembly.IsAbsentee)
                        elrolorMessage = curAssembly.GetMessageAgendaForAbsentJuradical(manProcRow, manRow, debRow, curAssembly.IsRepeatedMeeting);
                    else
                        elrolorMessage = curAssembly.GetMessageAgenda(manProcRow, manRow, debRow, curAssembly.IsRepeatedMeeting);

                // The generated text is only a starting point, and the dialog's
                // NewElrolorMessageText replaces it on OK. Cancel returns after the controller,
                // debtor and case calls have run, but before auth data or any vault key is set.
                var elrolorMessageEdit = new FormElrolorMessageEdit(elrolorMessage, "Редактирование сообщения о собрании кредиторов", "Сообщение о собрании кредиторов", manProcRow.manproc_id);
                if (elrolorMessageEdit.ShowDialog(mainForm) == DialogResult.OK)
                    elrolorMessage = elrolorMessageEdit.NewElrolorMessageText;
                else
                    return;
            }

            // Auth and manager data are set only after the text is final, so a cancelled dialog
            // never reaches them.
            OBVEVO.Interop.Elrolor.SetAuthData(manRow);
            OBVEVO.Interop.Elrolor.AddManagerParamsValue(manRow, manProcRow);
            currentController.ParamsVault.AddData("ProcTypeReadable", manProcRow.p_shortname);
            // .Date drops the time part. ToShortDateString and ToShortTimeString format using the
            // current culture, so the same instant can produce different strings under different
            // regional settings.
            currentController.ParamsVault.AddData("MeetingDate", curAssembly.AssemblyDate.Date.ToShortDateString());
            currentController.ParamsVault.AddData("MeetingTime", curAssembly.AssemblyDate.ToShortTimeString());
            // An absentee meeting keeps the full address. An in-person one has every match of six
            // digits, a comma and an optional space removed, so "123456, A" becomes "A". The same
            // rule applies to the registration and examination places below.
            if (curAssembly.IsAbsentee)
                currentController.ParamsVault.AddData("MeetingPlace", curAssembly.АдресСобрания.AddressString);
            else
                currentController.ParamsVault.AddData("MeetingPlace", Regex.Replace(curAssembly.АдресСобрания.AddressString, @"\d{6}\,\s?", ""));
            currentController.ParamsVault.AddData("RegistrationDate", curAssembly.AssemblyRegBegin.Date.ToShortDateString());
            currentController.ParamsVault.AddData("RegistrationTimeBegin", curAssembly.AssemblyRegBegin.ToShortTimeString());
            currentController.ParamsVault.AddData("RegistrationTimeEnd", curAssembly.AssemblyRegEnd.ToShortTimeString());
            if (curAssembly.IsAbsentee)
                currentController.ParamsVault.AddData("RegistrationPlace", curAssembly.АдресСобрания.AddressString);
            else
                currentController.ParamsVault.AddData("RegistrationPlace", Regex.Replace(curAssembly.АдресСобрания.AddressString, @"\d{6}\,\s?", ""));
            // Document examination takes its date from AssemblyDocBegin, but its place comes from
            // AcquaintanceAddress rather than from the meeting address.
            currentController.ParamsVault.AddData("ExaminationDate", curAssembly.AssemblyDocBegin.Date.ToShortDateString());
            currentController.ParamsVault.AddData("ExaminationTimeBegin", curAssembly.AssemblyDocBegin.ToShortTimeString());
            currentController.ParamsVault.AddData("ExaminationTimeEnd", curAssembly.AssemblyDocEnd.ToShortTimeString());
            // "Заочное" (in absentia) when IsAbsentee is true, otherwise "Очное" (in person).
            currentController.ParamsVault.AddData("KindAssembly", curAssembly.IsAbsentee ? "Заочное" : "Очное");
            if (curAssembly.IsAbsentee)
                currentController.ParamsVault.AddData("ExaminationPlace", curAssembly.AcquaintanceAddress.AddressString);
            else
                currentController.ParamsVault.AddData("ExaminationPlace", Regex.Replace(curAssembly.AcquaintanceAddress.AddressString, @"\d{6}\,\s?", ""));
            currentController.ParamsVault.AddData("DecreeType", manProcRow.p_readablename);
            currentController.ParamsVault.AddData("DecreeDate", manProcRow.procedure_start.Date.ToShortDateString());
            // The edited text is stored under both Annotation and MessageText.
            currentController.ParamsVault.AddData("Annotation", elrolorMessage);
            currentController.ParamsVault.AddData("MessageText", elrolorMessage);
            // The message type is looked up by its Russian name rather than passed as a constant.
            currentController.ParamsVault.AddData("MessageType", ControllerEFRSB.GetMessageType("Сообщение о собрании кредиторов"));
            currentController.ParamsVault.AddData("ManagerPostAddress", manRow.c_address);
            currentController.ParamsVault.AddData("RegionTimeZone", ControllerEFRSB.GetRegionTimeZone(manProcRow));

            // This variant passes no owner window to OpenForm.
            OBVEVO.Interop.Elrolor.OpenForm("Заполнение сообщения на ЕФРСБ о собрании кредиторов");
        }

        /// <summary>
        /// Replacement for AssemblyMessage. It takes no preset text: the text is always built and
        /// edited through a CreditorMeetingMessageAdapter, and the result is read from
        /// GetMessageText. mainForm owns the edit dialog, and owner is handed to OpenForm.
        /// </summary>
        public static void AssemblyMessage2(AssemblyAdapter curAssembly, Guid managerId, Guid procedureId, Guid debtorId, IWin32Window mainForm = null, IWin32Window owner = null)
        {
            var manager = OBVEVO.Data.BO.ManagerBO.GetById(managerId);
            var manProc = OBVEVO.Data.BO.ManagerProcedureBO.GetById(managerId, procedureId, debtorId);
            var deb = OBVEVO.Data.BO.DeptorBO.GetById(debtorId);
            if (!OBVEVO.Interop.Elrolor.IsElrolorMessageAvailable(manager, manProc, deb))
                return;
            var manProcRow = manProc.ManagerProcedure[0];
            var manRow = manager.Manager[0];
            var debRow = deb.Deptor[0];

            var isPhysical = OBVEVO.Data.BO.DeptorBO.IsPhysical(debRow);

            // As in the older variant, the controller is created and cleared and the debtor and
            // case data are added before the dialog, so these calls have already run if the user
            // cancels.
            var currentController = OBVEVO.Interop.Elrolor.NewController(isPhysical);
            currentController.ParamsVault.ClearVault();

            OBVEVO.Interop.Elrolor.AddDeptorDataToElrolorLib(debtorId, isPhysical, managerId, procedureId);
            OBVEVO.Interop.Elrolor.SetCaseAndInnData(debRow, manProcRow);

            string elrolorMessage = string.Empty;
            // Of all the adapter calls in this class, only this one passes the real isPhysical
            // value to CreditorMeetingMessageAdapter. The others pass false. The false given to
            // the form is the same flag that CommAssemblyMessage sets from the assembly row.
            var elrolorMessageEdit = new FormElrolorMessageEdit(new CreditorMeetingMessageAdapter(
                manProcRow,
                manRow,
                debRow,
                curAssembly.GetAssemblyRow,
                Interop.Elrolor.Model.MessageType.Meeting2, 
                isPhysical), false, "Редактирование сообщения о собрании кредиторов");

            // Only OK continues. Any other dialog result leaves the vault without meeting keys and
            // opens no form.
            if (elrolorMessageEdit.ShowDialog(mainForm) == DialogResult.OK)
                elrolorMessage = elrolorMessageEdit.GetMessageText;
            else
                return;

            OBVEVO.Interop.Elrolor.SetAuthData(manRow);
            OBVEVO.Interop.Elrolor.AddManagerParamsValue(manRow, manProcRow);
            currentController.ParamsVault.AddData("ProcTypeReadable", manProcRow.p_shortname);
            currentController.ParamsVault.AddData("MeetingDate", curAssembly.AssemblyDate.Date.ToShortDateString());
            currentController.ParamsVault.AddData("MeetingTime", curAssembly.AssemblyDate.ToShortTimeString());
            if (curAssembly.IsAbsentee)
                currentController.ParamsVault.AddData("MeetingPlace", curAssembly.АдресСобрания.AddressString);
            else
                currentController.ParamsVault.AddData("MeetingPlace", Regex.Replace(curAssembly.АдресСобрания.AddressString, @"\d{6}\,\s?", ""));

            // Регистрация
            currentController.ParamsVault.AddData("RegistrationDate", curAssembly.AssemblyRegBegin.Date.ToShortDateString());
            currentController.ParamsVault.AddData("RegistrationTimeBegin", curAssembly.AssemblyRegBegin.ToShortTimeString());
            currentController.ParamsVault.AddData("RegistrationTimeEnd", curAssembly.AssemblyRegEnd.ToShortTimeString());
            if (curAssembly.IsAbsentee)
                currentController.ParamsVault.AddData("RegistrationPlace", curAssembly.АдресСобрания.AddressString);
            else
                currentController.ParamsVault.AddData("RegistrationPlace", Regex.Replace(curAssembly.АдресСобрания.AddressString, @"\d{6}\,\s?", ""));

            currentController.ParamsVault.AddData("ExaminationDate", curAssembly.AssemblyDocBegin.Date.ToShortDateString());
            currentController.ParamsVault.AddData("ExaminationTimeBegin", curAssembly.AssemblyDocBegin.ToShortTimeString());
            currentController.ParamsVault.AddData("ExaminationTimeEnd", curAssembly.AssemblyDocEnd.ToShortTimeString());

            currentController.ParamsVault.AddData("KindAssembly", curAssembly.IsAbsentee ? "Заочное" : "Очное");
            // This is the one place that adds MeetingAgenda. It is built by GetNewAgendaText from
            // the assembly's question list, not by AssemblyAdapter.GetAgendaText.
            currentController.ParamsVault.AddData("MeetingAgenda", GetNewAgendaText(curAssembly));
            if (curAssembly.IsAbsentee)
                currentController.ParamsVault.AddData("ExaminationPlace", curAssembly.AcquaintanceAddress.AddressString);
            else
                currentController.ParamsVault.AddData("ExaminationPlace", Regex.Replace(curAssembly.AcquaintanceAddress.AddressString, @"\d{6}\,\s?", ""));

            currentController.ParamsVault.AddData("DecreeType", manProcRow.p_readablename);
            currentController.ParamsVault.AddData("DecreeDate", manProcRow.procedure_start.Date.ToShortDateString());
            currentController.ParamsVault.AddData("Annotation", elrolorMessage);
            currentController.ParamsVault.AddData("MessageText", elrolorMessage);
            currentController.ParamsVault.AddData("MessageType", ControllerEFRSB.GetMessageType("Сообщение о собрании кредиторов"));
            currentController.ParamsVault.AddData("ManagerPostAddress", manRow.c_address);
            // CorAddressAU holds the same c_address value as ManagerPostAddress. Both keys are
            // filled.
            currentController.ParamsVault.AddData("CorAddressAU", manRow.c_address);
            currentController.ParamsVault.AddData("RegionTimeZone", ControllerEFRSB.GetRegionTimeZone(manProcRow));

            OBVEVO.Interop.Elrolor.OpenForm("Заполнение сообщения на ЕФРСБ о собрании кредиторов", owner);
        }

        /// <summary>
        /// Turns the agenda questions into one line each, in the number, space, title order of the
        /// collection. Questions (1, "Report") and (2, "Vote") give "1 Report", a newline, "2
        /// Vote", a newline. The last line also ends with a newline, and an empty collection gives
        /// an empty string.
        /// </summary>
        private static string GetNewAgendaText(AssemblyAdapter assembly)
        {
            var nag = new StringBuilder();
            foreach (var item in assembly.Вопросы)
            {
                nag.AppendLine(item.номерВсписке + " " + item.названиеВопроса);
            }
            return nag.ToString();
        }

        /// <summary>
        /// Older result message for a creditor meeting. As in AssemblyMessage, a non-empty
        /// _messageText skips generation and the dialog.
        /// </summary>
        [Obsolete("Use AssemlbyResultMessage2")]
        public static void AssemlbyResultMessage(AssemblyAdapter curAssembly, Guid managerId, Guid procedureId, Guid debtorId, IWin32Window mainForm = null, string _messageText = null)
        {
            var manager = OBVEVO.Data.BO.ManagerBO.GetById(managerId);
            var manProc = OBVEVO.Data.BO.ManagerProcedureBO.GetById(managerId, procedureId, debtorId);
            var deb = OBVEVO.Data.BO.DeptorBO.GetById(debtorId);
            if (!OBVEVO.Interop.Elrolor.IsElrolorMessageAvailable(manager, manProc, deb))
                return;
            var manProcRow = manProc.ManagerProcedure[0];
            var manRow = manager.Manager[0];
            var debRow = deb.Deptor[0];

            var elrolorMessage = _messageText;

            // Unlike AssemblyMessage, no controller exists yet at this point, so a cancel returns
            // before any Elrolor setup call.
            if (string.IsNullOrEmpty(_messageText))
            {
                // The starting text comes from GetMessageCredClaimResult, with no branch on
                // absentee or physical status.
                elrolorMessage = curAssembly.GetMessageCredClaimResult(manProcRow, manRow, debRow);
                var elrolorMessageEdit = new FormElrolorMessageEdit(elrolorMessage, "Редактирование сообщения о результате проведения СК", "Сообщение о результате проведения СК", manProcRow.manproc_id);
                if (elrolorMessageEdit.ShowDialog(mainForm) == DialogResult.OK)
                    elrolorMessage = elrolorMessageEdit.NewElrolorMessageText;
                else
                    return;
            }

            // Debtor type and controller are worked out only after the text is final. This method
            // never calls ClearVault.
            var isPhysical = OBVEVO.Data.BO.DeptorBO.IsPhysical(debRow);

            var currentController = OBVEVO.Interop.Elrolor.NewController(isPhysical);
            // Here SetAuthData runs before the case and debtor calls. In AssemblyMessage the order
            // is reversed.
            OBVEVO.Interop.Elrolor.SetAuthData(manRow);
            OBVEVO.Interop.Elrolor.SetCaseAndInnData(debRow, manProcRow);

            OBVEVO.Interop.Elrolor.AddDeptorDataToElrolorLib(debtorId, isPhysical, managerId, procedureId);
            OBVEVO.Interop.Elrolor.AddManagerParamsValue(manRow, manProcRow);
            currentController.ParamsVault.AddData("ProcTypeReadable", manProcRow.p_shortname);
            currentController.ParamsVault.AddData("MessageType", ControllerEFRSB.GetMessageType("Сообщение о результате проведения СК"));
            // Result messages store their text under MessageTextMResult rather than MessageText.
            currentController.ParamsVault.AddData("MessageTextMResult", elrolorMessage);
            currentController.ParamsVault.AddData("KindAssembly", curAssembly.IsAbsentee ? "Заочное" : "Очное");

            // The title here differs from the message-type name used above.
            OBVEVO.Interop.Elrolor.OpenForm("Результат проведения собрания кредиторов");
        }

        /// <summary>
        /// Replacement for AssemlbyResultMessage. The dialog runs first, and all controller setup
        /// is skipped if the user cancels.
        /// </summary>
        public static void AssemlbyResultMessage2(AssemblyAdapter curAssembly, Guid managerId, Guid procedureId, Guid debtorId, IWin32Window mainForm = null, IWin32Window owner = null)
        {
            var manager = OBVEVO.Data.BO.ManagerBO.GetById(managerId);
            var manProc = OBVEVO.Data.BO.ManagerProcedureBO.GetById(managerId, procedureId, debtorId);
            var deb = OBVEVO.Data.BO.DeptorBO.GetById(debtorId);
            if (!OBVEVO.Interop.Elrolor.IsElrolorMessageAvailable(manager, manProc, deb))
                return;
            var manProcRow = manProc.ManagerProcedure[0];
            var manRow = manager.Manager[0];
            var debRow = deb.Deptor[0];

            string elrolorMessage = string.Empty;
            // The adapter gets MessageType.MeetingResult and a fixed false, not the debtor's
            // physical flag.
            var elrolorMessageEdit = new FormElrolorMessageEdit(new CreditorMeetingMessageAdapter(
                manProcRow,
                manRow,
                debRow,
                curAssembly.GetAssemblyRow,
                Interop.Elrolor.Model.MessageType.MeetingResult,
                false), false, "Редактирование сообщения о результате проведения СК");
            
            if (elrolorMessageEdit.ShowDialog(mainForm) == DialogResult.OK)
                elrolorMessage = elrolorMessageEdit.GetMessageText;
            else
                return;

            // As in the older variant, the controller is created only after OK, and the vault is
            // not cleared.
            var isPhysical = OBVEVO.Data.BO.DeptorBO.IsPhysical(debRow);

            var currentController = OBVEVO.Interop.Elrolor.NewController(isPhysical);
            OBVEVO.Interop.Elrolor.SetAuthData(manRow);
            OBVEVO.Interop.Elrolor.SetCaseAndInnData(debRow, manProcRow);

            OBVEVO.Interop.Elrolor.AddDeptorDataToElrolorLib(debtorId, isPhysical, managerId, procedureId);
            OBVEVO.Interop.Elrolor.AddManagerParamsValue(manRow, manProcRow);
            currentController.ParamsVault.AddData("ProcTypeReadable", manProcRow.p_shortname);
            currentController.ParamsVault.AddData("MessageType", ControllerEFRSB.GetMessageType("Сообщение о результате проведения СК"));
            currentController.ParamsVault.AddData("MessageTextMResult", elrolorMessage);
            // CorAddressAU is added here, but ManagerPostAddress is not.
            currentController.ParamsVault.AddData("CorAddressAU", manRow.c_address);

            currentController.ParamsVault.AddData("KindAssembly", curAssembly.IsAbsentee ? "Заочное" : "Очное");

            OBVEVO.Interop.Elrolor.OpenForm("Результат проведения собрания кредиторов", owner);
        }

        /// <summary>
        /// Notice of a creditor-committee session. The adapter depends on the assembly row's
        /// is_absentee flag, and this method never calls ClearVault.
        /// </summary>
        public static void CommAssemblyMessage(AssemblyAdapter curAssembly, Guid managerId, Guid procedureId, Guid debtorId, IWin32Window mainForm = null, IWin32Window owner = null)
        {
            var manager = OBVEVO.Data.BO.ManagerBO.GetById(managerId);
            var manProc = OBVEVO.Data.BO.ManagerProcedureBO.GetById(managerId, procedureId, debtorId);
            var deb = OBVEVO.Data.BO.DeptorBO.GetById(debtorId);
            if (!OBVEVO.Interop.Elrolor.IsElrolorMessageAvailable(manager, manProc, deb))
                return;
            var manProcRow = manProc.ManagerProcedure[0];
            var manRow = manager.Manager[0];
            var debRow = deb.Deptor[0];

            string elrolorMessage = string.Empty;

            BaseMessageAdapter messageAdapter;
            var isAbsent = false;
            // The choice reads GetAssemblyRow.is_absentee directly, not the IsAbsentee property
            // used elsewhere in this class.
            if (curAssembly.GetAssemblyRow.is_absentee)
            {
                // For an absentee session the plain BaseMessageAdapter is built without the
                // assembly row, so no meeting details go into the generated text.
                messageAdapter = new BaseMessageAdapter(Interop.Elrolor.Model.MessageType.Committee2,
                        manProcRow,
                        manRow,
                        debRow);
                isAbsent = true;
            }
            else
            {
                // CreditorMeetingMessageAdapter can be stored in this BaseMessageAdapter variable,
                // so both branches hand the form the same parameter type.
                messageAdapter = new CreditorMeetingMessageAdapter(
                    manProcRow,
                    manRow,
                    debRow,
                    curAssembly.GetAssemblyRow,
                    Interop.Elrolor.Model.MessageType.Committee2,
                    false);
            }
            // isAbsent is true only on the absentee branch and goes to the form's second argument.
            var elrolorMessageEdit = new FormElrolorMessageEdit(
                messageAdapter,
                isAbsent,
                "Редактирование уведомления о заседании комитета");
            // Cancel returns before any Elrolor call has been made.
            if (elrolorMessageEdit.ShowDialog(mainForm) == DialogResult.OK)
                elrolorMessage = elrolorMessageEdit.GetMessageText;
            else
                return;

            var isPhysical = OBVEVO.Data.BO.DeptorBO.IsPhysical(debRow);

            var currentController = OBVEVO.Interop.Elrolor.NewController(isPhysical);
            OBVEVO.Interop.Elrolor.SetAuthData(manRow);
            OBVEVO.Interop.Elrolor.SetCaseAndInnData(debRow, manProcRow);

            OBVEVO.Interop.Elrolor.AddDeptorDataToElrolorLib(debtorId, isPhysical, managerId, procedureId);
            OBVEVO.Interop.Elrolor.AddManagerParamsValue(manRow, manProcRow);
            currentController.ParamsVault.AddData("ProcTypeReadable", manProcRow.p_shortname);
            currentController.ParamsVault.AddData("MeetingDate", curAssembly.AssemblyDate.Date.ToShortDateString());
            currentController.ParamsVault.AddData("MeetingTime", curAssembly.AssemblyDate.ToShortTimeString());

            // Unlike the creditor-meeting methods, the six-digit prefix is stripped whether or not
            // the session is held in absentia.
            currentController.ParamsVault.AddData("MeetingPlace", Regex.Replace(curAssembly.АдресСобрания.AddressString, @"\d{6}\,\s?", ""));

            // The same Russian name is used for the message type and, below, for the form title.
            currentController.ParamsVault.AddData("MessageType", ControllerEFRSB.GetMessageType("Уведомление о проведении комитета кредиторов"));
            currentController.ParamsVault.AddData("MessageText", elrolorMessage);
            currentController.ParamsVault.AddData("RegionTimeZone", ControllerEFRSB.GetRegionTimeZone(manProcRow));

            OBVEVO.Interop.Elrolor.OpenForm("Уведомление о проведении комитета кредиторов", owner);
        }

        /// <summary>
        /// Result message for a committee session. mainForm has no default here, so callers must
        /// pass it. The adapter choice and the isAbsent flag follow the same rule as
        /// CommAssemblyMessage.
        /// </summary>
        public static void CommAssemblyResultMessage(AssemblyAdapter curAssembly, Guid managerId, Guid procedureId, Guid debtorId, IWin32Window mainForm, IWin32Window owner = null)
        {
            var manager = OBVEVO.Data.BO.ManagerBO.GetById(managerId);
            var manProc = OBVEVO.Data.BO.ManagerProcedureBO.GetById(managerId, procedureId, debtorId);
            var deb = OBVEVO.Data.BO.DeptorBO.GetById(debtorId);

            if (!OBVEVO.Interop.Elrolor.IsElrolorMessageAvailable(manager, manProc, deb))
                return;

            var manProcRow = manProc.ManagerProcedure[0];
            var manRow = manager.Manager[0];
            var debRow = deb.Deptor[0];

            string elrolorMessage = string.Empty;

            BaseMessageAdapter messageAdapter;
            var isAbsent = false;
            // Same row-level is_absentee test as in CommAssemblyMessage.
            if (curAssembly.GetAssemblyRow.is_absentee)
            {
                messageAdapter = new BaseMessageAdapter(Interop.Elrolor.Model.MessageType.CommitteeResult,
                        manProcRow,
                        manRow,
                        debRow);
                isAbsent = true;
            }
            else
            {
                messageAdapter = new CreditorMeetingMessageAdapter(
                    manProcRow,
                    manRow,
                    debRow,
                    curAssembly.GetAssemblyRow,
                    Interop.Elrolor.Model.MessageType.CommitteeResult,
                    false);
            }

            // The form's second argument is true only for an absentee session.
            var editForm = new FormElrolorMessageEdit(
                messageAdapter,
                isAbsent,
                "Редактирование сообщения о результате заседания комитета");

            if (editForm.ShowDialog(mainForm) == DialogResult.OK)
                elrolorMessage = editForm.GetMessageText;
            else
                return;

            var isPhysical = OBVEVO.Data.BO.DeptorBO.IsPhysical(debRow);

            // Created only after OK, and the vault is not cleared first.
            var elrolorActionController = OBVEVO.Interop.Elrolor.NewController(isPhysical);
            OBVEVO.Interop.Elrolor.SetAuthData(manRow);
            OBVEVO.Interop.Elrolor.SetCaseAndInnData(debRow, manProcRow);

            OBVEVO.Interop.Elrolor.AddDeptorDataToElrolorLib(debtorId, isPhysical, managerId, procedureId);
            OBVEVO.Interop.Elrolor.AddManagerParamsValue(manRow, manProcRow);

            // Only the procedure type, message type and text are added. No meeting date, place or
            // time zone is stored for this form.
            elrolorActionController.ParamsVault.AddData("ProcTypeReadable", manProcRow.p_shortname);
            elrolorActionController.ParamsVault.AddData("MessageType",
                ControllerEFRSB.GetMessageType("Сообщение о результатах проведения комитета кредиторов"));
            elrolorActionController.ParamsVault.AddData("MessageText", elrolorMessage);

            OBVEVO.Interop.Elrolor.OpenForm("Сообщение о результатах проведения комитета кредиторов", owner);
        }

        /// <summary>
        /// Notice of a meeting of the debtor's current and former workers. Auth, case and debtor
        /// data are set before the dialog, and manager data only after OK.
        /// </summary>
        public static void WorkerAssemblyMessage(
            AssemblyAdapter curAssembly, Guid managerId, Guid procedureId, Guid debtorId,
            IWin32Window mainForm, IWin32Window owner = null)
        {
            var manager = OBVEVO.Data.BO.ManagerBO.GetById(managerId);
            var manProc = OBVEVO.Data.BO.ManagerProcedureBO.GetById(managerId, procedureId, debtorId);
            var deb = OBVEVO.Data.BO.DeptorBO.GetById(debtorId);
            
            if (!OBVEVO.Interop.Elrolor.IsElrolorMessageAvailable(manager, manProc, deb))
                return;
            
            var manProcRow = manProc.ManagerProcedure[0];
            var manRow = manager.Manager[0];
            var debRow = deb.Deptor[0];

            var isPhysical = OBVEVO.Data.BO.DeptorBO.IsPhysical(debRow);

            // The controller is created before the dialog and is never cleared.
            var currentController = OBVEVO.Interop.Elrolor.NewController(isPhysical);

            // Unlike the result methods, these three calls happen before the dialog, so they have
            // already run if the user cancels.
            OBVEVO.Interop.Elrolor.SetAuthData(manRow);
            OBVEVO.Interop.Elrolor.SetCaseAndInnData(debRow, manProcRow);
            OBVEVO.Interop.Elrolor.AddDeptorDataToElrolorLib(debtorId, isPhysical, managerId, procedureId);

            string elrolorMessage = string.Empty;
            // Built with MessageType.MeetingWorker2. The meeting is treated as in person at the
            // form level (false) whatever IsAbsentee says.
            var elrolorMessageEdit = new FormElrolorMessageEdit(new CreditorMeetingMessageAdapter(
                manProcRow,
                manRow,
                debRow,
                curAssembly.GetAssemblyRow,
                Interop.Elrolor.Model.MessageType.MeetingWorker2, 
                false), false, "Редактирование сообщения о собрании работников, бывших работников должника");

            if (elrolorMessageEdit.ShowDialog(mainForm) == DialogResult.OK)
                elrolorMessage = elrolorMessageEdit.GetMessageText;
            else
                return;

            // AddManagerParamsValue is the only setup call deferred until after OK in this method.
            OBVEVO.Interop.Elrolor.AddManagerParamsValue(manRow, manProcRow);
            currentController.ParamsVault.AddData("MeetingDate", curAssembly.AssemblyDate.Date.ToShortDateString());
            currentController.ParamsVault.AddData("MeetingTime", curAssembly.AssemblyDate.ToShortTimeString());
            // The place is always stripped of its six-digit prefix. Absentee status goes into
            // IsAbsentAssembly instead of choosing the address form.
            currentController.ParamsVault.AddData("MeetingPlace",
                Regex.Replace(curAssembly.АдресСобрания.AddressString, @"\d{6}\,\s?", ""));

            // The agenda comes from AssemblyAdapter.GetAgendaText, not from the local
            // GetNewAgendaText.
            currentController.ParamsVault.AddData("AgendaText", curAssembly.GetAgendaText());
            // bool.ToString stores "True" or "False".
            currentController.ParamsVault.AddData("IsAbsentAssembly", curAssembly.IsAbsentee.ToString());
            currentController.ParamsVault.AddData("MessageText", elrolorMessage);
            currentController.ParamsVault.AddData("MessageType", ControllerEFRSB.GetMessageType("Уведомление о проведении собрания работников, бывших работников должника"));
            currentController.ParamsVault.AddData("RegionTimeZone", ControllerEFRSB.GetRegionTimeZone(manProcRow));

            OBVEVO.Interop.Elrolor.OpenForm("Уведомление о проведении собрания работников, бывших работников должника", owner);
        }

        /// <summary>
        /// Result message for a workers' meeting. It adds the meeting date, the count of registered
        /// participants and a claim total to the vault.
        /// </summary>
        public static void WorkerAssemblyResultMessage(
            AssemblyAdapter curAssembly, Guid managerId, Guid procedureId, Guid debtorId,
            IWin32Window mainForm, IWin32Window owner = null)
        {
            var manager = OBVEVO.Data.BO.ManagerBO.GetById(managerId);
            var manProc = OBVEVO.Data.BO.ManagerProcedureBO.GetById(managerId, procedureId, debtorId);
            var deb = OBVEVO.Data.BO.DeptorBO.GetById(debtorId);

            if (!OBVEVO.Interop.Elrolor.IsElrolorMessageAvailable(manager, manProc, deb))
                return;

            var manProcRow = manProc.ManagerProcedure[0];
            var manRow = manager.Manager[0];
            var debRow = deb.Deptor[0];

            string elrolorMessage = string.Empty;

            var elrolorMessageEdit = new FormElrolorMessageEdit(new CreditorMeetingMessageAdapter(
                manProcRow,
                manRow,
                debRow,
                curAssembly.GetAssemblyRow,
                Interop.Elrolor.Model.MessageType.MeetingWorkerResult,
                false
            ), false, "Редактирование сообщения о результате собрания работников");

            // Cancel returns before any Elrolor call.
            if (elrolorMessageEdit.ShowDialog(mainForm) == DialogResult.OK)
                elrolorMessage = elrolorMessageEdit.GetMessageText;
            else
                return;

            var isPhysical = OBVEVO.Data.BO.DeptorBO.IsPhysical(debRow);

            // Created only after OK. The vault is not cleared.
            var elrolorActionController = OBVEVO.Interop.Elrolor.NewController(isPhysical);
            OBVEVO.Interop.Elrolor.SetAuthData(manRow);
            OBVEVO.Interop.Elrolor.SetCaseAndInnData(debRow, manProcRow);

            OBVEVO.Interop.Elrolor.AddDeptorDataToElrolorLib(debtorId, isPhysical, managerId, procedureId);
            OBVEVO.Interop.Elrolor.AddManagerParamsValue(manRow, manProcRow);
            elrolorActionController.ParamsVault.AddData("ProcTypeReadable", manProcRow.p_shortname);
            elrolorActionController.ParamsVault.AddData("MessageType",
                ControllerEFRSB.GetMessageType("Сведения о решениях, принятых собранием работников, бывших работников должника"));
            elrolorActionController.ParamsVault.AddData("MessageText", elrolorMessage);
            // The key is written as MettingDate. Changing its spelling changes which vault entry
            // gets filled.
            elrolorActionController.ParamsVault.AddData("MettingDate", curAssembly.AssemblyDate.Date.ToShortDateString());
            // КоличествоЗарегистрированных is stored as text through ToString.
            elrolorActionController.ParamsVault.AddData("CountWorker", curAssembly.КоличествоЗарегистрированных.ToString());
            // The total is taken for the procedure's manproc_id, from queue Queue.Two cast to
            // byte, as of DateTime.Now. Running the same message at another moment can therefore
            // give a different sum. ToString formats it with the current culture.
            elrolorActionController.ParamsVault.AddData("Summ",
                OBVEVO.Data.BO.CreditorClaimBO.GetTotalClaimSumInQueue(manProcRow.manproc_id, (byte) OBVEVO.Common.Settings.Queue.Two, DateTime.Now)
                    .ToString());

            OBVEVO.Interop.Elrolor.OpenForm("Сведения о решениях, принятых собранием работников, бывших работников должника", owner);
        }

        /// <summary>
        /// Notice of a meeting of construction participants. The setup order is the same as in
        /// AssemblyMessage2: create and clear the controller, add debtor and case data, show the
        /// dialog, then set auth and manager data.
        /// </summary>
        public static void BuilderAssemblyMessage(AssemblyAdapter curAssembly, Guid managerId, Guid procedureId, Guid debtorId, IWin32Window mainForm = null, IWin32Window owner = null)
        {
            var manager = OBVEVO.Data.BO.ManagerBO.GetById(managerId);
            var manProc = OBVEVO.Data.BO.ManagerProcedureBO.GetById(managerId, procedureId, debtorId);
            var deb = OBVEVO.Data.BO.DeptorBO.GetById(debtorId);
            if (!OBVEVO.Interop.Elrolor.IsElrolorMessageAvailable(manager, manProc, deb))
                return;
            var manProcRow = manProc.ManagerProcedure[0];
            var manRow = manager.Manager[0];
            var debRow = deb.Deptor[0];

            var isPhysical = OBVEVO.Data.BO.DeptorBO.IsPhysical(debRow);

            var currentController = OBVEVO.Interop.Elrolor.NewController(isPhysical);
            // Cleared before the debtor and case calls, as in the creditor-meeting variants.
            currentController.ParamsVault.ClearVault();

            OBVEVO.Interop.Elrolor.AddDeptorDataToElrolorLib(debtorId, isPhysical, managerId, procedureId);
            OBVEVO.Interop.Elrolor.SetCaseAndInnData(debRow, manProcRow);

            string elrolorMessage = string.Empty;
            // Built with MessageType.MeetingParticipantsBuilding2, and both flags are false.
            var elrolorMessageEdit = new FormElrolorMessageEdit(new CreditorMeetingMessageAdapter(
                manProcRow,
                manRow,
                debRow,
                curAssembly.GetAssemblyRow,
                Interop.Elrolor.Model.MessageType.MeetingParticipantsBuilding2,
                false), false, "Редактирование уведомления о проведении собрания участников строительства");

            if (elrolorMessageEdit.ShowDialog(mainForm) == DialogResult.OK)
                elrolorMessage = elrolorMessageEdit.GetMessageText;
            else
                return;

            // Auth data is set only after OK, so a cancel leaves it untouched.
            OBVEVO.Interop.Elrolor.SetAuthData(manRow);
            OBVEVO.Interop.Elrolor.AddManagerParamsValue(manRow, manProcRow);
            currentController.ParamsVault.AddData("ProcTypeReadable", manProcRow.p_shortname);
            currentController.ParamsVault.AddData("MeetingDate", curAssembly.AssemblyDate.Date.ToShortDateString());
            currentController.ParamsVault.AddData("MeetingTime", curAssembly.AssemblyDate.ToShortTimeString());
            // The six-digit prefix is always stripped here. This method never checks IsAbsentee.
            currentController.ParamsVault.AddData("MeetingPlace",
                Regex.Replace(curAssembly.АдресСобрания.AddressString, @"\d{6}\,\s?", ""));
            
            currentController.ParamsVault.AddData("DecreeType", manProcRow.p_readablename);
            currentController.ParamsVault.AddData("DecreeDate", manProcRow.procedure_start.Date.ToShortDateString());

            currentController.ParamsVault.AddData("MessageText", elrolorMessage);
            // The agenda goes under Agenda, and it comes from GetAgendaText, not GetNewAgendaText.
            currentController.ParamsVault.AddData("Agenda", curAssembly.GetAgendaText());
            currentController.ParamsVault.AddData("MessageType",
                ControllerEFRSB.GetMessageType("Уведомление о проведении собрания участников строительства"));
            currentController.ParamsVault.AddData("ManagerPostAddress", manRow.c_address);
            currentController.ParamsVault.AddData("RegionTimeZone", ControllerEFRSB.GetRegionTimeZone(manProcRow));

            OBVEVO.Interop.Elrolor.OpenForm("Уведомление о проведении собрания участников строительства", owner);
        }

        /// <summary>
        /// Result message for a construction-participant meeting. The dialog comes first, and after
        /// OK the same setup runs as in the committee result: no vault clear, and only the
        /// procedure type, message type and text are stored.
        /// </summary>
        public static void BuilderAssemblyResultMessage(AssemblyAdapter curAssembly, Guid managerId, Guid procedureId, Guid debtorId, IWin32Window mainForm, IWin32Window owner = null)
        {
            var manager = OBVEVO.Data.BO.ManagerBO.GetById(managerId);
            var manProc = OBVEVO.Data.BO.ManagerProcedureBO.GetById(managerId, procedureId, debtorId);
            var deb = OBVEVO.Data.BO.DeptorBO.GetById(debtorId);

            if (!OBVEVO.Interop.Elrolor.IsElrolorMessageAvailable(manager, manProc, deb))
                return;

            var manProcRow = manProc.ManagerProcedure[0];
            var manRow = manager.Manager[0];
            var debRow = deb.Deptor[0];

            string elrolorMessage = string.Empty;

            // The adapter is always CreditorMeetingMessageAdapter with MeetingPartBuildResult.
            // There is no absentee branch as in the committee methods.
            var elrolorMessageEdit = new FormElrolorMessageEdit(new CreditorMeetingMessageAdapter(
                manProcRow,
                manRow,
                debRow,
                curAssembly.GetAssemblyRow,
                Interop.Elrolor.Model.MessageType.MeetingPartBuildResult,
                false), false, "Редактирование сообщения о результатах собрания участников строительства");

            if (elrolorMessageEdit.ShowDialog(mainForm) == DialogResult.OK)
                elrolorMessage = elrolorMessageEdit.GetMessageText;
            else
                return;

            var isPhysical = OBVEVO.Data.BO.DeptorBO.IsPhysical(debRow);

            // Created only after OK, so a cancelled dialog makes no Elrolor call at all.
            var elrolorActionController = OBVEVO.Interop.Elrolor.NewController(isPhysical);
            OBVEVO.Interop.Elrolor.SetAuthData(manRow);
            OBVEVO.Interop.Elrolor.SetCaseAndInnData(debRow, manProcRow);

            OBVEVO.Interop.Elrolor.AddDeptorDataToElrolorLib(debtorId, isPhysical, managerId, procedureId);
            OBVEVO.Interop.Elrolor.AddManagerParamsValue(manRow, manProcRow);

            elrolorActionController.ParamsVault.AddData("ProcTypeReadable", manProcRow.p_shortname);
            elrolorActionController.ParamsVault.AddData("MessageType",
                ControllerEFRSB.GetMessageType("Сообщение о результатах проведения собрания участников строительства"));
            elrolorActionController.ParamsVault.AddData("MessageText", elrolorMessage);

            // The title matches the message-type name passed to GetMessageType above.
            OBVEVO.Interop.Elrolor.OpenForm("Сообщение о результатах проведения собрания участников строительства", owner);
        }
    }
}
