using System;

namespace OBVEVO.Domain.DebtorDebt
{
    /// <summary>
    /// Должник досудебная претензия
    /// </summary>
    public class DebtorPretenzionInfoData
    {
        /// <summary>
        /// Фактически направлено
        /// </summary>
        public Boolean IsSend
        {
            // Uninitialized auto-properties: strings default to null and flags to false.
            get;
            set;
        }

        /// <summary>
        /// Получен ответ
        /// </summary>
        public Boolean IsAnswerReceived
        {
            get;
            set;
        }

        /// <summary>
        /// дата отправки
        /// </summary>
        public String SendDate
        {
            // The send and answer dates are strings paired with the flags above by convention
            // only.
            get;
            set;
        }

        /// <summary>
        /// дата получения ответа
        /// </summary>
        public String AnswerReceivedDate
        {
            get;
            set;
        }

        /// <summary>
        /// одобренная сумма
        /// </summary>
        public String ApprovedSumm
        {
            // The approved amount is text, so parse it before using it as a number.
            get;
            set;
        }

        /// <summary>
        /// Примечание
        /// </summary>
        public String Notes
        {
            get;
            set;
        }
    }
}
