/*
 * Holds one creditor claim taken from a court document: creditor identity and registration codes,
 * queue and part, status, sum and commitment, linked by CasebookDocId and ManProcId.
 */
using System;

namespace GARTARO.Domain
{
    public class CourtCreditorClaim
    {
        public Guid Id { get; set; }

        public string CreditorName { get; set; }

        public string CreditorShortName { get; set; }

        public string CreditorAdress { get; set; }

        public string CreditorINN { get; set; }

        public string CreditorOGRN { get; set; }

        public Guid CasebookDocId { get; set; }

        /// <summary>
        /// byte limits QueueNumber and Part to 0–255.
        /// </summary>
        public byte QueueNumber { get; set; }

        public byte Part { get; set; }

        public int Status { get; set; }

        public Guid ManProcId { get; set; }

        public decimal ClaimSum { get; set; }

        public string Commitment { get; set; }
    }
}
