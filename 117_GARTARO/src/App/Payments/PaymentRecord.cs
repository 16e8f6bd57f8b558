/*
 * Holds one payment against a claim, with the same fields as PaymentHistory in App.Claims.
 */
using System;

namespace App.Payments
{
	internal class PaymentRecord
	{
		public Guid HistId { get; set; }
		public Guid ClaimId { get; set; }
		public Guid? OutcomeId { get; set; }
		public DateTime DatePaid { get; set; }
		public decimal SumPaid { get; set; }
	}
}
