using System;
using Newtonsoft.Json;

namespace OBVEVO.Domain.Efrsb.CreditorSelectForEfsrb
{
    /// <summary>
    /// Информация о требовании кредитора
    /// </summary>
    public class CreditorClaimInfo
    {
        /// <summary>
        /// ID требования
        /// </summary>
        private Guid _claimId;

        /// <summary>
        /// ID требования
        /// </summary>
        public Guid ClaimId
        {
            get => _claimId; 
            set => _claimId = value;
        }

        /// <summary>
        /// ID ссылки на требование
        /// </summary>
        private Guid? _claimRefId;

        /// <summary>
        /// ID ссылки на требование
        /// </summary>
        public Guid? ClaimRefId
        {
            // Null when the claim has no reference. Guid.Empty is never stored here by the row
            // parser, which skips NULL columns.
            get => _claimRefId; 
            set => _claimRefId = value;
        }

        /// <summary>
        /// ID группы требования
        /// </summary>
        private Guid? _claimGroupId;

        /// <summary>
        /// ID группы требования
        /// </summary>
        public Guid? ClaimGroupId
        {
            get => _claimGroupId; 
            set => _claimGroupId = value;
        }

        /// <summary>
        /// Очередь реестра
        /// </summary>
        private byte _claimQueue;

        /// <summary>
        /// Очередь реестра
        /// </summary>
        public byte ClaimQueue
        {
            get => _claimQueue; 
            set => _claimQueue = value;
        }

        /// <summary>
        /// Очередь в группе
        /// </summary>
        private byte _claimGroupQueue;

        /// <summary>
        /// Очередь в группе
        /// </summary>
        public byte ClaimPart
        {
            // The property name ClaimPart maps onto the group queue field, so code that reads one
            // name and writes the other is touching the same value.
            get => _claimGroupQueue; 
            set => _claimGroupQueue = value;
        }

        /// <summary>
        /// Kept as decimal so that money sums read from the database keep their exact fractional
        /// digits.
        /// </summary>
        private decimal _claimSum;

        public decimal ClaimSum
        {
            get => _claimSum;
            set => _claimSum = value;
        }

        /// <summary>
        /// The converter decides the JSON text form of this date. The value stays null when the
        /// source column was NULL.
        /// </summary>
        [JsonConverter(typeof(Converters.JsonConverters.DateConverter))]
        public DateTime? ClaimReceiptDate { get; set; }

        public string ClaimCommitment { get; set; }

        public string ClaimBasisOfOccurrence { get; set; }
    }
}
