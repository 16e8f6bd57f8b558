/*
 * Binds a new income row by setting its Amount to 1, the value SaveRecordsTask checks for flags
 * and reference warnings.
 */
using System.Runtime.InteropServices;
using App.Commit;

namespace App.Rendering
{
	[ComVisible(true)]
	public class IncomeRecordBinder : RecordBinder
	{
		public IncomeRecordBinder(global::DataSync.AccountDataSet.TransactionRow transactionRow, RecordSession recordSession)
			: base(transactionRow, recordSession)
		{
			row.Amount = 1;
		}
	}
}
