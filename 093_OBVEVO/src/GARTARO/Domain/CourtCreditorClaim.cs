/*
 * Plain data holder for one creditor's claim. It ties the claim to a Casebook document and a
 * ManProcId, and carries the creditor's identity, the claim's registry queue and part, its status
 * and its sum.
 */
using System;

namespace GARTARO.Domain
{
    /// <summary>
    /// код Id 
    /// CreditorName Наименование кредитора
    /// CreditorINN Инн кредитора
    /// CreditorOGRN ОГРН
    /// CasebookDocId 
    /// Commitment комментарий
    /// </summary>
    public class CourtCreditorClaim
    {
        public Guid Id { set; get; }
        public string CreditorName { set; get; }
        public string CreditorShortName { set; get; }
        public string CreditorAdress { set; get; }
        public string CreditorINN { set; get; }
        public string CreditorOGRN { set; get; }

        /// <summary>
        /// This is a non-nullable Guid, so a claim without a document holds Guid.Empty rather than
        /// null.
        /// </summary>
        public Guid CasebookDocId { set; get; }

        /// <summary>
        /// QueueNumber and Part are bytes limited to 0–255 and can't be null, unlike the nullable
        /// int Queue and Part in CreditorClaimInfo.
        /// </summary>
        public byte QueueNumber { set; get; }
        public byte Part { set; get; }
        public int Status { set; get; }

        public Guid ManProcId { set; get; }

        public decimal ClaimSum { set; get; }

        public string Commitment { set; get; }
    }
}
