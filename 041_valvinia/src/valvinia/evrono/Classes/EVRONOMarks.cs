namespace valvinia.evrono.Classes
{
    /// <summary>
    /// Метки команд подсистемы «Электронный документооборот».
    /// </summary>
    public class EVRONOMarks
    {
        /// <summary>
        /// Команда подписи и отправки документов.
        /// </summary>
        public const string CLICK_SIGN_AND_SEND = "CLICK_SIGN_AND_SEND";

        /// <summary>
        /// The mark's value equals its name; marks are matched by this exact string.
        /// </summary>
        public const string SIGN_BY_DSM_UTIL = "SIGN_BY_DSM_UTIL";

        /// <summary>
        /// Команда обработки входящих сообщений.
        /// </summary>
        public const string PROCESS_INCOMING_MESSAGES = "PROCESS_INCOMING_MESSAGES";
        /// <summary>
        /// Команда подписания выбранных сообщений.
        /// </summary>
        public const string SIGN_SELECTED = "SIGN_SELECTED";

        /// <summary>
        /// Unlike SIGN_SELECTED, this mark carries no selection of messages.
        /// </summary>
        public const string SIGN_ALL = "SIGN_ALL";
        /// <summary>
        /// Команда подписания уведомлений.
        /// </summary>
        public const string SIGN_NOTIFICATIONS = "SIGN_NOTIFICATIONS";
    }
}
