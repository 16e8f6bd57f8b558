/*
 * Describes a creditor claim in the registry: the creditor, queue and part, inclusion and
 * exclusion dates with reasons, sum, source document, interest terms and links to a referenced
 * claim, registry entry, casebook document and ManProcId.
 */
using OBVEVO.Domain.Creditor;
using System;

namespace GARTARO.Domain
{
    public class CreditorClaimInfo
    {
        public Guid ClaimId { get; set; }
        public CreditorInfo Creditor { get; set; }
        /// <summary>
        /// Nullable here, unlike the byte fields of CourtCreditorClaim, so an unassigned queue or
        /// part stays null.
        /// </summary>
        public Int32? Queue { get; set; }
        public Int32? Part { get; set; }
        public DateTime? DateIn { get; set; }
        public String Reason { get; set; }
        public DateTime? ExcludeDate { get; set; }
        public String ExcludeReason { get; set; }
        public DateTime? ClaimDate { get; set; }
        /// <summary>
        /// Not nullable, so an unset sum reads as zero.
        /// </summary>
        public Decimal ClaimSum { get; set; }
        public String DocumentName { get; set; }
        public Int32? DocumentType { get; set; }
        public DateTime? DocumentDate { get; set; }
        public String Commitment { get; set; }
        public Decimal? PercRate { get; set; }
        public String PercPeriod { get; set; }
        public Guid? ClaimRefId { get; set; }
        public Guid RegistryId { get; set; }
        public Boolean IsBuilder { get; set; }
        public Guid? CasebookDocId { get; set; }
        public Guid ManProcId { get; set; }
    }
}
