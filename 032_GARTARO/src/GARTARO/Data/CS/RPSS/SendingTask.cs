/*
 * A cold Task that, once started, maps a mail record and its manager to a send request and calls
 * the supplied send function with the shared auth data. On an OK response it stamps the mail
 * record with the returned letter id, a waiting-for-API status and the current time. The
 * dispatcher creates it unstarted, starts it, and reads its properties for logging.
 */
using OBVEVO.Data;
using OBVEVO.Domain.Mail.RPSS;
using OBVEVO.Domain.Mails;
using OBVEVO.Domain.PacketRequest;
using System;
using System.Threading.Tasks;


namespace GARTARO.Data.CS.RPSS
{
    public class SendingTask : Task<SendLetterResponse>
    {
        public MailOutInfo MailOut { get; private set; }
        public ManagerInfo Manager { get; private set; }
        public ApiAuthData AuthData { get; private set; }
        public int NumberOf { get; private set; }

        /// <summary>
        /// The work lambda goes to the base Task constructor, so nothing runs until Start is
        /// called.
        /// </summary>
        public SendingTask(MailOutInfo mailOut, ManagerInfo manager, ApiAuthData authData, Func<SendLetterRequest, ApiAuthData, SendLetterResponse> send, int numberOf) : 
            base(() => SendLetter(mailOut, manager, authData, send))
        {
            MailOut = mailOut;
            Manager = manager;
            AuthData = authData;
            NumberOf = numberOf;
        }

        private static SendLetterResponse SendLetter(MailOutInfo mailOut, ManagerInfo manager, ApiAuthData authData, Func<SendLetterRequest, ApiAuthData, SendLetterResponse> send)
        {
            SendLetterRequest sendLetterRequest = MailOutInfoMapper.MapToSendLetterRequest(mailOut, manager);
            SendLetterResponse sendLetterResponse = send(sendLetterRequest, authData);
            // The mail record is changed only on success. A failed response is returned as is for
            // the caller to report, and an exception from mapping or sending faults the task.
            if (sendLetterResponse.IsOK)
            {
                mailOut.RpssId = sendLetterResponse.LetterId.ToString();
                mailOut.RpssStatus = RpssMailStatus.WaitSendingApi;
                mailOut.RpssCreateDate = DateTime.Now;
            }
            return sendLetterResponse;
        }
    }
}
