namespace OBVEVO.Domain.DebtorDebt
{
    /// <summary>
    /// Claim letter stage; sent and answered flags stand apart from their dates, and the agreed sum
    /// is stored as text.
    /// </summary>
    public class DebtorPretenzionInfoData
    {
        /// <summary>
        /// Претензия направлена
        /// </summary>
        public bool IsSend { get; set; }
        /// <summary>
        /// Получен ответ на претензию
        /// </summary>
        public bool IsAnswerReceived { get; set; }
        /// <summary>
        /// Дата отправки претензии
        /// </summary>
        public string SendDate { get; set; }
        /// <summary>
        /// Дата получения ответа на претензию
        /// </summary>
        public string AnswerReceivedDate { get; set; }
        /// <summary>
        /// Согласованная сумма с кредитором
        /// </summary>
        public string ApprovedSumm { get; set; }
        /// <summary>
        /// Примечение
        /// </summary>
        public string Notes { get; set; }
    }
}
