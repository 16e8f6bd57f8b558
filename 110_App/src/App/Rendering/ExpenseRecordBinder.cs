/*
 * Binds a new expense row by setting its Amount to 2, which makes RecordBinder.SetAmount store
 * values negated.
 */
using System.Runtime.InteropServices;
using App.Commit;

namespace App.Rendering
{
	[ComVisible(true)]
	public class ExpenseRecordBinder : RecordBinder
	{
		public ExpenseRecordBinder(global::DataSync.AccountDataSet.TransactionRow transactionRow, RecordSession recordSession)
			: base(transactionRow, recordSession)
		{
			row.Amount = 2;
		}
	}
}
