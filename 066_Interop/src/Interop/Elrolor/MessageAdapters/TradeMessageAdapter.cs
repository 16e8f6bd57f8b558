using OBVEVO.Data;

using Interop.Elrolor.Controller;
using Interop.Elrolor.Model;

namespace Interop.Elrolor.MessageAdapters
{
    /// <summary>
    /// Адаптер для сообщений о торгах.
    /// </summary>
    public class TradeMessageAdapter : BaseMessageAdapter
    {
        /// <summary>
        /// Текст сообщения, описывающий лоты и их порядок торгов.
        /// </summary>
        public string LotsInfoText { get; set; }

        /// <summary>
        /// Конструктор.
        /// </summary>
        /// <param name="manProcRow">Строка процедуры банкротства.</param>
        /// <param name="managerRow">Строка с данными арбитражного управляющего.</param>
        /// <param name="debtorRow">Строка с данными банкротьа дебитора.</param>
        /// <param name="lotsInfoText">Текст сообщения, описывающий лоты и их порядок торгов.</param>
        public TradeMessageAdapter(ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow, string lotsInfoText)
            : base(MessageType.Auction2, manProcRow, managerRow, debtorRow, ArbitralDecreeType.None, null)
        {
            // This has the same Auction2 type as TradeMessage2Adapter. Here the text is only the
            // lots part, and the generator wraps it in the full message.
            LotsInfoText = lotsInfoText;
        }

        /// <summary>
        /// Обертка для вызова функционала по подготовке и отправке сообщения ЕФРСБ.
        /// </summary>
        public override string GetMessageText()
        {
            // The procedure row and the settings are added by the generator. ManagerRow and
            // DebtorRow are not passed, so their data cannot appear in this text.
            return MessageTextGenerationController.GetTradeMessageForElrolor(ManProcRow, LotsInfoText, false, EfrsbMessageSettingsInfo);
        }
    }
}
