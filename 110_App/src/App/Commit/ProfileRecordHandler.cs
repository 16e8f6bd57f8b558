/*
 * Flush fills a default Sequence on the first debtor row, then passes the session's categories to
 * InsertAdded inside the transaction.
 */
using App.Adapters;
using DataAccess;
using System.Data;

namespace App.Commit
{
	internal class ProfileRecordHandler : RecordHandlerBase
	{
		public ProfileRecordHandler(RecordSession session, IDbConnection connection)
			: base(session, connection)
		{
		}

		protected override void Flush()
		{
			this.ApplyProfileDefaults();
			OrderDataAccess.InsertAdded(this.Provider.Categories, this.transaction);
		}
	}
}
