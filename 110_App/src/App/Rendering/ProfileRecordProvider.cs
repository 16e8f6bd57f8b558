/*
 * Record session that supplies ProfileRecordHandler as its command for the given connection; that
 * handler fills a default debtor Sequence and inserts the categories.
 */
using App.Commit;
using App.Core2;
using System;
using System.Data;
using System.Runtime.InteropServices;

namespace App.Rendering
{
	[ComVisible(true)]
	public class ProfileRecordProvider : RecordSession
	{
		public ProfileRecordProvider(IDbConnection connection, Guid ownerId)
			: base(connection, ownerId)
		{
		}

		protected override INode CreateCommand(IDbConnection connection)
		{
			return new ProfileRecordHandler(this, connection);
		}
	}
}
