/*
 * Carries one creditor claim: register and creditor identifiers, claim text, sum, queue, date and
 * its payment records.
 */
using System;
using System.Collections.Generic;
using App.Payments;

namespace App.Claims
{

	internal class ClaimRecord
	{
		public Guid ClaimId { get; set; }
		public Guid RegistryId { get; set; }
		public string CreditorName { get; set; }
		public string Claim { get; set; }
		public string Commitment { get; set; }
		public decimal ClaimSum { get; set; }
		public string CreditorInn { get; set; }
		public byte Queue { get; set; }
		public DateTime ClaimDate { get; set; }
		public List<PaymentRecord> Histories { get; set; }
		public Guid? TransactionId { get; set; }

		public ClaimRecord()
		{
			// Starts the payment list empty, so Histories is not null unless a caller sets it to
			// null.
			Histories = new List<PaymentRecord>();
		}
	}
}
