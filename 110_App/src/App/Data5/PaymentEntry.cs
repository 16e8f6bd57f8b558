/*
 * A dated payment line, one date plus one decimal amount, as listed in a report group's Payments.
 */
using System;

namespace App.Data5
{
    public class PaymentEntry
    {
		#region Fields

		private DateTime date;
		private decimal amount;


		#endregion Fields

		public DateTime Date
		{
			get { return date; }
			set { date = value; }
		}

		public decimal Amount
		{
			get { return amount; }
			set { amount = value; }
		}
	}
}
