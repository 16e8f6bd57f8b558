/*
 * Holds the string values of the action query parameter that ExtAjax.browser_external_ajax
 * switches on, grouped by area: package and storage, document preparation, sign requests and mail,
 * tickets and letter data, plus the names of query parameters. The dispatcher uppercases the
 * incoming action before matching, so every action value here is written in upper case. A new
 * action needs both a constant here and a case there.
 */
namespace valvinia.evrono.Classes.Actions
{
    /// <summary>
    /// Типы действий для AJAX запросов
    /// </summary>
    public static class ActionTypes
    {
        // Основные действия
        public const string PauContent = "PAU.CONTENT";
        /// <summary>
        /// The select2 actions answer list lookups for the page's dropdowns.
        /// </summary>
        public const string SenderSelect = "SENDER.SELECT2";
        public const string ReceiverSelect = "RECEIVER.SELECT2";
        public const string ProcedureSelect = "PROCEDURE.SELECT2";
        public const string PTypeSelect = "PTYPE.SELECT2";
        public const string PostcardReplyToSelect = "POSTCARD.REPLY-TO.SELECT2";
        /// <summary>
        /// The cover letter posted with this action must arrive before the text, PDF, pack and
        /// commit actions, which read it.
        /// </summary>
        public const string StorageChoose = "STORAGE.CHOOSE";
        /// <summary>
        /// Pack-and-sign and commit both take the postcard GUID from the guid_postcard query
        /// parameter.
        /// </summary>
        public const string StoragePackAndSign = "STORAGE.SKB.PACK-AND-SIGN";
        public const string StorageCommit = "STORAGE.SKB.COMMIT";
        /// <summary>
        /// A successful lookup is kept by ExtAjax and used by the later pack-and-sign call.
        /// </summary>
        public const string EfrsbGet = "EFRSB.GET";

        // Действия с документами
        public const string PrepCalcHash = "PREP.CALC-HASH";
        public const string PrepTextHashSize = "PREP.TEXT.HASH-SIZE";
        public const string PrepTextSign = "PREP.TEXT.SIGN";
        public const string PrepTextPdf = "PREP.TEXT.PDF";

        // Запросы на подпись
        public const string RequestToSign = "REQUEST.TO-SIGN";
        /// <summary>
        /// Reuses the certificate chosen earlier; RequestToSign clears that choice.
        /// </summary>
        public const string RequestSign = "REQUEST.SIGN";
        public const string RequestSignSelected = "REQUEST.SIGN-SELECTED";
        public const string RequestSignAll = "REQUEST.SIGN-ALL";
        public const string RequestTType = "REQUEST.TTYPE";
        public const string RequestToSignCount = "REQUEST.TO-SIGN-COUNT";
        public const string RequestToSignManagers = "REQUEST.TO-SIGN-MANAGERS";
        public const string RequestSignWindow = "REQUEST.SIGN-WINDOW";
        /// <summary>
        /// Starts background processing; progress is read with EVRONO.MAIL-PROCESS-STATUS.
        /// </summary>
        public const string MailProcess = "EVRONO.MAIL-PROCESS";
        /// <summary>
        /// Takes a from index and returns only the log lines added after it.
        /// </summary>
        public const string MailProcessStatus = "EVRONO.MAIL-PROCESS-STATUS";
        public const string AttachmentSave = "ATTACHMENT.SAVE";

        // Действия с квитанциями
        public const string LoadTicket = "LOAD.TICKET";
        public const string TicketText = "TICKET.TEXT";
        public const string TicketSignature = "TICKET.SIGNATURE";
        public const string TicketCert = "TICKET.CERT";

        // Действия с письмом
        public const string ProcedureDebtor = "PROCEDURE.DEBTOR";
        public const string Sender = "SENDER";
        public const string Procedure = "PROCEDURE";

        // Параметры запросов
        public const string ParamAction = "action";
        public const string ParamIdRequest = "id_request";
        public const string ParamQuery = "q";
        public const string ParamGuidPostcard = "guid_postcard";

    }
}
