/*
 * The claim fields of one tab row, sent to the page as JSON. Both dates use DateConverter and may
 * be null.
 */
using System;
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using OBVEVO.Domain.CreditorClaim;

namespace GARTARO.MonitoringProcedures.CreditorClaim.Models
{
    public class CreditorClaimInfo
    {
        public Guid ClaimId { get; set; }
        public decimal ClaimSum { get; set; }
        [JsonConverter(typeof(DateConverter))]
        public DateTime? ClaimReceiptDate { get; set; }
        public bool IsIncluded { get; set; }
        [JsonConverter(typeof(DateConverter))]
        public DateTime? ClaimDateIn { get; set; }
        /// <summary>
        /// OpenRevocationMark replaces this value with the user's choice before returning the row.
        /// </summary>
        public ClaimReviewSent ClaimReviewSent { get; set; }
        public string ClaimCommitment { get; set; }
    }
}
