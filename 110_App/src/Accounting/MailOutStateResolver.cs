/*
 * Maps a mail item's dates and flags to a MailOutResponseState by comparing them against a
 * reference time fixed when the resolver is built.
 */
namespace Accounting
{
    using OBVEVO.Domain.Mails;

    using System;

    public class MailOutStateResolver
    {
        private DateTime _sendDate;

        public MailOutStateResolver(DateTime sendDate)
        {
            _sendDate = sendDate;
        }

        /// <summary>
        /// Checks run in priority order, so a returned item stays Returned even if a response
        /// exists, and a MinValue date counts as unset. Example with reference time T and send date
        /// T-5d: an unset post-sent date gives Sended, T+1d gives WaitingResponse, and T-1d gives
        /// NoResponse.
        /// </summary>
        public MailOutResponseState ResolveState(DateTime sendDate, DateTime postSendedDate, bool hasResponse, bool isReturned)
        {
            MailOutResponseState responseStateOut;

            if (isReturned)
            {
                responseStateOut = MailOutResponseState.Returned;
            }
            else if (hasResponse)
            {
                responseStateOut = MailOutResponseState.ResponseReceived;
            }
            else if (sendDate == DateTime.MinValue || sendDate > _sendDate)
            {
                responseStateOut = MailOutResponseState.Draft;
            }
            else if (postSendedDate == DateTime.MinValue)
            {
                responseStateOut = MailOutResponseState.Sended;
            }
            else if (postSendedDate > _sendDate)
            {
                responseStateOut = MailOutResponseState.WaitingResponse;
            }
            else
            {
                responseStateOut = MailOutResponseState.NoResponse;
            }

            return responseStateOut;
        }
    }
}
