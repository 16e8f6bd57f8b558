using OBVEVO.Domain.Mails;
using System;

namespace GARTARO.Data.CS.Mail
{
    /// <summary>
    /// Status is judged against the date fixed at construction, not the clock at call time.
    /// </summary>
    public class MailOutController
    {
        private DateTime CurrentDate;

        public MailOutController(DateTime currentDate)
        {
            this.CurrentDate = currentDate;
        }

        /// <summary>
        /// Вычисляет статус исходящего письма
        /// </summary>
        /// <param name="sendDate">Дата отправки письма</param>
        /// <param name="responseWaitingDate">Дата ожидания ответа</param>
        /// <param name="hasReply">Есть ли ответ на письмо</param>
        /// <param name="isReturn">Является ли письмо возвратом</param>
        /// <returns> MailOutResponseState</returns>
        public MailOutResponseState GetMailOutResponseState(DateTime sendDate, DateTime responseWaitingDate, bool hasReply, bool isReturn)
        {
            //Возврат
            if (isReturn)
            {
                // Checks run in priority order: a return beats a reply, and both beat every date
                // test.
                return MailOutResponseState.Returned;
            }

            //Есть ответ
            if (hasReply)
            {
                return MailOutResponseState.ResponseReceived;
            }

            //Нет пока даты отправки
            if (sendDate == default(DateTime) || sendDate > CurrentDate)
            {
                // An unset send date, or one after the current date, both count as not yet sent.
                return MailOutResponseState.Draft;
            }

            //Есть дата отправки, но нет даты ожидания
            if (responseWaitingDate == default(DateTime))
            {
                return MailOutResponseState.Sended;
            }

            //Есть дата отправки, но пока не наступила дата ожидания
            if (responseWaitingDate > CurrentDate)
            {
                // Only a wait date strictly after CurrentDate is still pending; on the day itself
                // the result is WaitReplyOutOfDate.
                return MailOutResponseState.WaitingResponse;
            }

            //Все срок ожидания прошел
            return MailOutResponseState.NoResponse;

        }
    }
}
