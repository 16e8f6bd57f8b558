/*
 * Maps the current row of a data reader onto one transaction: each non-null column whose name is
 * known is read into its property, and other columns are ignored.
 */
using System;
using System.Data;

namespace App.Reports.Income
{
	internal class TransactionRecord
	{
		public Guid Id { get; set; }

		public int TransactionType { get; set; }

		public Guid? CurClaimId { get; set; }

		public bool IsConfirmedOutcome { get; set; }

		public bool IsConfirmedIncome { get; set; }

		public decimal Amount { get; set; }

		public TransactionRecord(IDataReader reader)
		{
			for (int i = 0; i < reader.FieldCount; i++)
			{
				// NULL columns are skipped, so a NULL cur_claim_id leaves CurClaimId null and a
				// NULL amount leaves Amount at zero.
				if (!reader.IsDBNull(i))
				{
					switch (reader.GetName(i))
					{
						case "transaction_id":
							this.Id = reader.GetGuid(i);
							break;
						case "transaction_type":
							this.TransactionType = reader.GetInt32(i);
							break;
						case "cur_claim_id":
							this.CurClaimId = reader.GetGuid(i); break;
						case "outcome_is_confirmed":
							this.IsConfirmedOutcome = reader.GetBoolean(i);
							break;
						case "income_is_confirmed":
							this.IsConfirmedIncome = reader.GetBoolean(i);
							break;
						case "amount":
							this.Amount = reader.GetDecimal(i);
							break;
					}
				}
			}
		}
	}
}
