using System;

namespace GARTARO.CurrentClaims.Data.Models
{
    /// <summary>
    /// Модель фактически выплаченной суммы по текущему требованию.
    /// </summary>
    public class CurCreditorClaimHistory
    {
        /// <summary>
        /// Конструктор.
        /// </summary>
        public CurCreditorClaimHistory()
        {
            // Defaults to confirmed so a history row with no linked transaction, or a NULL
            // outcome_is_confirmed, still reads as confirmed; the reader only overwrites this when
            // the column holds a value.
            IsConfirmed = true;
        }
        /// <summary>
        /// <see cref="CreditorClaimHistory.hist_id"/>
        /// </summary>
        public Guid HistId { get; set; }
        /// <summary>
        /// <see cref="CreditorClaimHistory.claim_id"/>
        /// </summary>
        public Guid ClaimId { get; set; }
        /// <summary>
        /// <see cref="CreditorClaimHistory.number_line"/>
        /// </summary>
        public long NumberLine { get; set; }
        /// <summary>
        /// <see cref="CreditorClaimHistory.date_in"/>
        /// </summary>
        public DateTime DateIn { get; set; }
        /// <summary>
        /// <see cref="CreditorClaimHistory.date_paid"/>
        /// </summary>
        public DateTime DatePaid { get; set; }
        /// <summary>
        /// <see cref="CreditorClaimHistory.comment"/>
        /// </summary>
        public string Comment { get; set; }
        /// <summary>
        /// <see cref="CreditorClaimHistory.sum_paid"/>
        /// </summary>
        public decimal SumPaid { get; set; }
        /// <summary>
        /// <see cref="CreditorClaimHistory.link_to_next"/>
        /// </summary>
        public string LinkToNext { get; set; }
        /// <summary>
        /// <see cref="CreditorClaimHistory.outcome_id"/>
        /// </summary>
        public Guid? OutcomeId { get; set; }
        /// <summary>
        /// Подтвержденность отмены транзакции.
        /// </summary>
        public bool IsConfirmed { get; set; }
    }
}
