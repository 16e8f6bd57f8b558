/*
 * Carries one creditor claim through a mass repayment: its queue and part, sum and rest, creditor
 * identity and bank details, and the amount to be repaid. The two money setters round to two
 * decimal places on every assignment. ClaimDate chooses one of two hidden dates by IsCurrent and
 * formats it as text. DBClaimQueue and the two raw dates are kept out of JSON, and the other
 * properties have no JsonProperty, so their keys follow the serializer's naming settings.
 */
using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.MassPayment
{
    public class MassPaymentClaimInfo
    {
        public System.Guid ClaimId { get; set; }

        public int ClaimQueue { get; set; }

        /// <summary>
        /// Ignored by JSON, so an object read back from a client has this at 0 until server code
        /// sets it.
        /// </summary>
        [JsonIgnore]
        public int DBClaimQueue { get; set; }

        public int ClaimPart { get; set; }

        public decimal ClaimSum { get; set; }
        
        private decimal claimRest;
        public decimal ClaimRest 
        { 
            get { return claimRest; }
            set
            {
                // Math.Round with no mode uses banker's rounding: 10.125 is stored as 10.12 and
                // 10.135 as 10.14.
                claimRest = Math.Round(value, 2);
            }
        }

        public bool IsCurrent { get; set; }

        public string CreditorName { get; set; }

        public bool IsCreditorPhysical { get; set; }

        public System.Guid CreditorRegistryId { get; set; }

        public bool IsCoOwned { get; set; }

        public bool IsOutOfRegister { get; set; }

        public Guid? ClaimGroupId { get; set; }

        public string INN { get; set; }

        public string OGRN { get; set; }

        public string BankDetails { get; set; }

        private decimal? willBeRepaid;
        public decimal? WillBeRepaid
        {
            get
            {
                return willBeRepaid;
            }
            set
            {
                // Null passes through unchanged so "no amount" stays distinct from zero; a value
                // such as 3.456 is stored as 3.46.
                if (value.HasValue)
                {
                    willBeRepaid = Math.Round(value.Value, 2);
                }
                else
                {
                    willBeRepaid = value;
                }
            }
        }

        [JsonIgnore]
        public DateTime? DateInVal { get; set; }

        [JsonIgnore]
        public DateTime? ClaimDateVal { get; set; }

        /// <summary>
        /// Get-only, so deserialization cannot set it. A missing chosen date yields null, not empty
        /// text, and the format gives a zero-padded day and month with literal dots and a
        /// four-digit year.
        /// </summary>
        public string ClaimDate 
        { 
            get
            {
                if (IsCurrent)
                {
                    return ClaimDateVal?.ToString("dd.MM.yyyy");
                }
                else
                {
                    return DateInVal?.ToString("dd.MM.yyyy");
                }
            }
        }

        public bool DontTakeInMassRepayment { get; set; }

        public string Commitment { get; set; }
    }
}
