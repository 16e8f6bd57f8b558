/*
 * Holds the data for one outgoing letter: the file to send, the recipient's identity and one-line
 * address, the letter's number, title and mail category, the one-line return address, and
 * free-text and reference fields.
 */
namespace OBVEVO.Domain.CreditorMeetings.Delivery
{
    public class DeliveryDetails
    {
        public string FILE_NAME { get; set; }
        /// <summary>
        /// Адрес получателя одной строкой
        /// </summary>
        public string ADDRESSLINE_TO { get; set; }
        public RecipientType RECIPIENT_TYPE { get; set; }
        public string RECIPIENT { get; set; }
        public string SNILS { get; set; }
        public string INN { get; set; }
        public string KPP { get; set; }
        public string LETTER_REG_NUMBER { get; set; }
        public string LETTER_TITLE { get; set; }
        public MailCategory MAILCATEGORY { get; set; }
        /// <summary>
        /// Адрес возврата одной строкой
        /// </summary>
        public string ADDRESSLINE_RETURN { get; set; }
        /// <summary>
        /// Nullable, so an unset value stays apart from an explicit false.
        /// </summary>
        public bool? WOMAILRANK { get; set; }
        public string ADDITIONAL_INFO { get; set; }
        public string LETTER_COMMENT { get; set; }
        public string NOTIFICATIONTYPE { get; set; }
        public string SENDERCOMMENT { get; set; }
        public bool NO_RETURN { get; set; }
        public string M4D_REFERENCE { get; set; }
        public string M4D_INFO { get; set; }
    }
}
