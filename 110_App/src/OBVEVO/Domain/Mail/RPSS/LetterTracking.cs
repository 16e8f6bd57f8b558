/*
 * Holds the tracking state of one letter: a track number, a delivery status, an OK flag with a
 * message, and an optional sent time. Status members have fixed numbers 0 to 8, with Unknown as 0,
 * so the numeric codes stay stable if members are reordered.
 */
using System;

namespace OBVEVO.Domain.Mail.RPSS
{
    public class LetterTracking
    {
        public String TrackNumber { get; set; }
        public Status DeliveryStatus { get; set; }
        public Boolean IsOK { get; set; }
        public String Message { get; set; }

        public DateTime? RussianPostSended { get; set; }

        public enum Status
        {
            Unknown = 0,
            Pending = 1,
            SubmittedToEPS = 2,
            SendError = 3,
            Accepted = 4,
            Processing = 5,
            DeliveredElectronically = 6,
            SentToPrint = 7,
            ProcessingError = 8
        }
    }
}
