/*
 * Flush fills a default Sequence on the first schedule row, then inserts the session's schedules
 * inside the unit of work's transaction.
 */
using App.Adapters;
using DataAccess;
using System.Data;

namespace App.Commit
{
	internal class ContactRecordHandler : RecordHandlerBase
	{
		public ContactRecordHandler(RecordSession session, IDbConnection connection)
			: base(session, connection)
		{
		}

		protected override void Flush()
		{
			this.ApplyInvoiceDefaults();
			RecordRepository2.InsertRecords(this.Provider.Schedules, this.transaction);
		}
	}
}
