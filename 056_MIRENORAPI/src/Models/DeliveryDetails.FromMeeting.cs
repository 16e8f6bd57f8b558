using MIRENOR.API.Enums;
using MeetingDelivery = OBVEVO.Domain.CreditorMeetings.Delivery;

namespace MIRENOR.API.Models;

public partial class DeliveryDetails
{
    public DeliveryDetails()
    {
    }

    /// <summary>
    /// The postal details of a meeting notice's addressee (AssemblyController's postal archive),
    /// field for field.
    /// </summary>
    public DeliveryDetails(MeetingDelivery.DeliveryDetails details)
    {
        FILE_NAME = details.FILE_NAME;
        ADDRESSLINE_TO = details.ADDRESSLINE_TO;
        RECIPIENT_TYPE = (RecipientType)(int)details.RECIPIENT_TYPE;
        RECIPIENT = details.RECIPIENT;
        SNILS = details.SNILS;
        INN = details.INN;
        KPP = details.KPP;
        LETTER_REG_NUMBER = details.LETTER_REG_NUMBER;
        LETTER_TITLE = details.LETTER_TITLE;
        MAILCATEGORY = (MailCategory)(int)details.MAILCATEGORY;
        ADDRESSLINE_RETURN = details.ADDRESSLINE_RETURN;
        WOMAILRANK = details.WOMAILRANK ?? false;
        ADDITIONAL_INFO = details.ADDITIONAL_INFO;
        LETTER_COMMENT = details.LETTER_COMMENT;
        NOTIFICATIONTYPE = details.NOTIFICATIONTYPE;
        SENDERCOMMENT = details.SENDERCOMMENT;
        NO_RETURN = details.NO_RETURN;
        M4D_REFERENCE = details.M4D_REFERENCE;
        M4D_INFO = details.M4D_INFO;
    }
}
