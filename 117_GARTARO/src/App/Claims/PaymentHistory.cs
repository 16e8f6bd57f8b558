/*
 * Records one payment against a claim: amount, date paid and an optional outcome identifier.
 */
using System;

namespace App.Claims
{
	internal class PaymentHistory
	{
		public Guid HistId { get; set; }
		public Guid ClaimId { get; set; }
		public decimal SumPaid { get; set; }
		public DateTime DatePaid { get; set; }
		public Guid? OutcomeId { get; set; }
	}
}
