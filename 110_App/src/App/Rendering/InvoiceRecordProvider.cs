/*
 * Record session that supplies InvoiceRecordHandler as its command for the given connection; that
 * handler fills a default Sequence and inserts the schedule rows.
 */
using App.Commit;
using App.Core2;
using System;
using System.Data;
using System.Runtime.InteropServices;

namespace App.Rendering
{
	[ComVisible(true)]
	public class InvoiceRecordProvider : RecordSession
	{
		public InvoiceRecordProvider(IDbConnection connection, Guid ownerId)
			: base(connection, ownerId)
		{
		}

		protected override INode CreateCommand(IDbConnection connection)
		{
			return new InvoiceRecordHandler(this, connection);
		}
	}
}
