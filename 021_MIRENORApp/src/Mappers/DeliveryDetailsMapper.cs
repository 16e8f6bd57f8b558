/*
 * Converts mail records both ways between the API's DeliveryDetails model and the app's MailInfo
 * object, field by field and without validation, so null values pass through unchanged. The two
 * methods mirror each other. The only fields that change on the way are the recipient type, which
 * becomes a person flag and back, and the certificate, which is not carried in either direction.
 */
using MIRENOR.API.Enums;
using MIRENOR.API.Models;
using MIRENOR.App.Domain;

namespace MIRENOR.App.Mappers
{
    internal static class DeliveryDetailsMapper
    {
        /// <summary>
        /// Any RECIPIENT_TYPE other than Individual gives RecepientIsPerson false, which
        /// MapToDeliveryDetails turns back into LegalEntity, so such values do not survive a round
        /// trip.
        /// </summary>
        public static MailInfo MapToMailInfo(DeliveryDetails deliveryDetails)
        {
            // Certificate is left null here; a caller that needs one must assign it after mapping.
            return new MailInfo()
            {
                FileName = deliveryDetails.FILE_NAME,
                Recepient = deliveryDetails.RECIPIENT,
                RecepientAddress = deliveryDetails.ADDRESSLINE_TO,
                LetterTitle = deliveryDetails.LETTER_TITLE,
                MailCategory = deliveryDetails.MAILCATEGORY,
                INN = deliveryDetails.INN,
                KPP = deliveryDetails.KPP,
                SNILS = deliveryDetails.SNILS,
                RecepientIsPerson = deliveryDetails.RECIPIENT_TYPE == RecipientType.Individual,
                AddressForReturn = deliveryDetails.ADDRESSLINE_RETURN,
                LetterNumber = deliveryDetails.LETTER_REG_NUMBER,
                MailWithoutRank = deliveryDetails.WOMAILRANK,
                AddressAdditionalInfo = deliveryDetails.ADDITIONAL_INFO,
                LetterCommentaryF103 = deliveryDetails.LETTER_COMMENT,
                M4D_Reference = deliveryDetails.M4D_REFERENCE,
                M4D_Info = deliveryDetails.M4D_INFO,
                NoReturn = deliveryDetails.NO_RETURN,
                SenderComment = deliveryDetails.SENDERCOMMENT,
                NotificationType = deliveryDetails.NOTIFICATIONTYPE,
                Certificate = null
            };
        }

        /// <summary>
        /// The bool maps true to Individual and false to LegalEntity; MailInfo.Certificate is not
        /// copied.
        /// </summary>
        public static DeliveryDetails MapToDeliveryDetails(MailInfo mailInfo)
        {
            return new DeliveryDetails()
            {
                FILE_NAME = mailInfo.FileName,
                RECIPIENT = mailInfo.Recepient,
                ADDRESSLINE_TO = mailInfo.RecepientAddress,
                LETTER_TITLE = mailInfo.LetterTitle,
                MAILCATEGORY = mailInfo.MailCategory,
                INN = mailInfo.INN,
                KPP = mailInfo.KPP,
                SNILS = mailInfo.SNILS,
                RECIPIENT_TYPE = mailInfo.RecepientIsPerson ? RecipientType.Individual : RecipientType.LegalEntity,
                ADDRESSLINE_RETURN = mailInfo.AddressForReturn,
                LETTER_REG_NUMBER = mailInfo.LetterNumber,
                WOMAILRANK = mailInfo.MailWithoutRank,
                ADDITIONAL_INFO = mailInfo.AddressAdditionalInfo,
                LETTER_COMMENT = mailInfo.LetterCommentaryF103,
                M4D_REFERENCE = mailInfo.M4D_Reference,
                M4D_INFO = mailInfo.M4D_Info,
                NO_RETURN = mailInfo.NoReturn,
                SENDERCOMMENT = mailInfo.SenderComment,
                NOTIFICATIONTYPE = mailInfo.NotificationType
            };
        }

    }

}
