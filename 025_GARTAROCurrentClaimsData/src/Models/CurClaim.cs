using System;

namespace GARTARO.CurrentClaims.Data.Models
{
    /// <summary>
    /// Модель текущего требования кредитора.
    /// </summary>
    public class CurClaim
    {
        /// <summary>
        /// <see cref="CreditorClaim.claim_id"/>
        /// </summary>
        public Guid ClaimId { get; set; }
        /// <summary>
        /// <see cref="CreditorClaim.date_in"/>
        /// </summary>
        public DateTime DateIn { get; set; }
        /// <summary>
        /// <see cref="CreditorClaim.claim_date"/>
        /// </summary>
        public DateTime ClaimDate { get; set; }
        /// <summary>
        /// <see cref="CreditorClaim.claim_no"/>
        /// </summary>
        public int ClaimNo { get; set; }
        /// <summary>
        /// <see cref="CreditorClaim.number_line"/>
        /// </summary>
        public int NumberLine { get; set; }
        /// <summary>
        /// <see cref="CreditorClaim.commitment"/>
        /// </summary>
        public string Commitment { get; set; }
        /// <summary>
        /// <see cref="CreditorClaim.claim"/>
        /// </summary>
        public string Claim { get; set; }
        /// <summary>
        /// <see cref="CreditorClaim.registry_id"/>
        /// </summary>
        public Guid RegistryId { get; set; }
        /// <summary>
        /// <see cref="CreditorClaim.author"/>
        /// </summary>
        public Guid? Author { get; set; }
        /// <summary>
        /// <see cref="CreditorClaim.transaction_id"/>
        /// </summary>
        public Guid? TransactionId { get; set; }
        /// <summary>
        /// <see cref="CreditorClaim.datetime_added"/>
        /// </summary>
        public DateTime DateTimeAdded { get; set; }
        /// <summary>
        /// <see cref="CreditorClaim.man_proc_team_id"/>
        /// </summary>
        public Guid? ManProcTeamId { get; set; }
        /// <summary>
        /// <see cref="CreditorClaim.save_changed_date"/>
        /// </summary>
        public DateTime SaveChangedDate { get; set; }
        /// <summary>
        /// <see cref="CreditorClaim.is_mortgaged_property"/>
        /// </summary>
        public bool IsMortgagedProperty { get; set; }
        /// <summary>
        /// ID процедуры.
        /// </summary>
        public Guid ManprocId { get; set; }
        /// <summary>
        /// <see cref="CreditorClaim.claim_sum"/>
        /// </summary>
        public decimal ClaimSum { get; set; }
    }
}
