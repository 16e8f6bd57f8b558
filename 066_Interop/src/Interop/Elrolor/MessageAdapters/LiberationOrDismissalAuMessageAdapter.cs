using OBVEVO.Data;

using Interop.Elrolor.Controller;
using Interop.Elrolor.Model;

namespace Interop.Elrolor.MessageAdapters
{
    /// <summary>
    /// Адаптер для сообщений об освобождении или об отстранении от исполнения обязанностей.
    /// </summary>
    public class LiberationOrDismissalAuMessageAdapter : BaseMessageAdapter
    {
        /// <summary>
        /// Признак "Сообщение об отстранении".
        /// </summary>
        public bool IsAboutDismissalAU { get; set; }

        /// <summary>
        /// Конструктор.
        /// </summary>
        /// <param name="manProcRow">Строка процедуры банкротства.</param>
        /// <param name="managerRow">Строка с данными арбитражного управляющего.</param>
        /// <param name="debtorRow">Строка с данными банкротьа дебитора.</param>
        /// <param name="isAboutDismissalAU">Признак "Сообщение об отстранении".</param>
        public LiberationOrDismissalAuMessageAdapter(
            ManagerProcedureDS.ManagerProcedureRow manProcRow
            , ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow
            , bool isAboutDismissalAU)
            : base(MessageType.ArbitralDecree, manProcRow, managerRow, debtorRow, ArbitralDecreeType.ArbitralDecree6, null)
        {
            // The base call fixes the message type to ArbitralDecree and the decree to
            // ArbitralDecree6. This flag is the only thing that separates the dismissal message
            // from the release message.
            IsAboutDismissalAU = isAboutDismissalAU;
        }

        /// <summary>
        /// Обертка для вызова функционала по подготовке и отправке сообщения ЕФРСБ.
        /// </summary>
        public override string GetMessageText()
        {
            // One builder serves both messages. The flag passed last selects the wording.
            return MessageTextGenerationController.GetArbitralDecree6MessageText(
                EfrsbMessageSettingsInfo
                , ManProcRow
                , ManagerRow
                , DebtorRow
                , IsAboutDismissalAU);
        }

        /// <summary>
        /// Определяет имя файла в зависимости от типа сообщения.
        /// </summary>
        public override string GetGetFileNameToSave()
        {
            // These strings become file names. Any change must keep them free of characters that
            // Windows does not allow in file names.
            if (IsAboutDismissalAU)
                return "Сообщения об отстранении арбитражного управляющего";
            else
                return "Сообщения об освобождении арбитражного управляющего";
        }
    }
}
