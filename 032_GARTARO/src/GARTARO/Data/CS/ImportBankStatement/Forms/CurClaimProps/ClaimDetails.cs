/*
 * Holds one claim's creditor, number, date, sum, commitment, reason and payment history as a
 * mutable record whose properties pass values straight to and from private fields without checks.
 * Having no access modifier, the class is internal to its assembly.
 */
using System;
using System.Collections.Generic;

namespace GARTARO.Data.CS.ImportBankStatement.Forms.CurClaimProps
{
    class ClaimDetails
    {

        private string creditorName;

        public string CreditorName
        {
            get
            {
                return this.creditorName;
            }
            set
            {
                this.creditorName = value;
            }
        }

        private int number;

        public int Number
        {
            get
            {
                return this.number;
            }
            set
            {
                this.number = value;
            }
        }

        /// <summary>
        /// Until assigned, this holds DateTime.MinValue, because the field has no initializer.
        /// </summary>
        private DateTime claimDate;

        public DateTime ClaimDate
        {
            get
            {
                return this.claimDate;
            }
            set
            {
                this.claimDate = value;
            }
        }

        /// <summary>
        /// Any decimal is stored as given, including zero or negative amounts, and the value is 0
        /// until set.
        /// </summary>
        private decimal claimSum;

        public decimal ClaimSum
        {
            get
            {
                return this.claimSum;
            }
            set
            {
                this.claimSum = value;
            }
        }

        private string commitment;

        public string Commitment
        {
            get
            {
                return this.commitment;
            }
            set
            {
                this.commitment = value;
            }
        }

        private string claimReason;

        public string ClaimReason
        {
            get
            {
                return this.claimReason;
            }
            set
            {
                this.claimReason = value;
            }
        }

        /// <summary>
        /// No list is created here, so Histories returns null until one is assigned; the setter
        /// keeps the caller's list reference, so later changes to that list show through this
        /// property.
        /// </summary>
        private System.Collections.Generic.List<PaymentHistoryEntry> histories;

        public System.Collections.Generic.List<PaymentHistoryEntry> Histories
        {
            get
            {
                return this.histories;
            }
            set
            {
                this.histories = value;
            }
        }
    }
}
