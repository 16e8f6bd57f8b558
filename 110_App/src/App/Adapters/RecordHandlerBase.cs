/*
 * Base unit of work for the commit handlers. It holds the record session and gives subclasses
 * helpers that fill a missing or non-positive Sequence on the first schedule row or the first
 * debtor row.
 */
using App.Commit;
using App.Dialogs;
using CreditorRegistry;
using DataAccess;
using System.Data;

namespace App.Adapters
{
	internal class RecordHandlerBase : UnitOfWork
	{
		protected RecordSession Provider;

		public RecordHandlerBase(RecordSession session, IDbConnection connection)
			: base(connection)
		{
			this.Provider = session;
		}

		protected override void Flush()
		{
		}

		protected void ApplyInvoiceDefaults()
		{
			if (this.Provider.Schedules.ItemList.Count > 0)
			{
				DebtAccount.ItemListRow row = this.Provider.Schedules.ItemList[0];
				if (row.IsSequenceNull() || row.Sequence <= 0)
				{
					// The value read for the ledger within this transaction, plus one; checked
					// makes an overflow throw.
					row.Sequence = checked(RecordRepository2.GetFirstLong(this.Provider.LedgerId, this.transaction) + 1);
				}
			}
		}

		protected void ApplyProfileDefaults()
		{
			if (this.Provider.Categories.Debtors.Count > 0)
			{
				DebtorsDataSet.DebtorsRow row = this.Provider.Categories.Debtors[0];
				if (row.IsSequenceNull() || row.Sequence <= 0)
				{
					// The count for the ledger plus one, so three existing rows give a Sequence of
					// 4.
					row.Sequence = checked(OrderDataAccess.CountById(this.Provider.LedgerId, this.transaction) + 1);
				}
			}
		}
	}
}
