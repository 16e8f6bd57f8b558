/*
 * Holds a queue and part number, a claim list, and totals for claimed sum, paid sum and paid
 * percentage.
 */
using System.Collections.Generic;
using App.Exchange;

namespace App.Summaries
{
	internal class ClaimSummary
	{
		public byte Queue { get; set; }
		public byte Part { get; set; }
		public List<ClaimExchange> Claims { get; set; }
		public decimal TotalClaimSum { get; set; }
		public decimal TotalPaidSum { get; set; }
		public decimal TotalPaidPercent { get; set; }
	}
}
