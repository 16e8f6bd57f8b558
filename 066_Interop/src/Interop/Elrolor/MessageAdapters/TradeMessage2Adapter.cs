using OBVEVO.Data;

using Interop.Elrolor.Model;

namespace Interop.Elrolor.MessageAdapters
{
    /// <summary>
    /// Адаптер для сообщений о торгах.
    /// </summary>
    public class TradeMessage2Adapter : BaseMessageAdapter
    {
        /// <summary>
        /// Текст сообщения, описывающий лоты и их порядок торгов.
        /// </summary>
        public string MessageText { get; set; }

        /// <summary>
        /// The message type is fixed to Auction2. Unlike TradeMessageAdapter, the text is returned
        /// exactly as passed, with no settings or procedure data added.
        /// </summary>
        public TradeMessage2Adapter(ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow, DeptorDS.DeptorRow debtorRow, string messageText)
             : base(MessageType.Auction2, manProcRow, managerRow, debtorRow, ArbitralDecreeType.None, null)
        {
            MessageText = messageText;
        }

        /// <summary>
        /// Обертка для вызова функционала по подготовке и отправке сообщения ЕФРСБ.
        /// </summary>
        public override string GetMessageText()
        {
            // Returns the stored text unchanged, including null.
            return MessageText;
        }
    }
}
