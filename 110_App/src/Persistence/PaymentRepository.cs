/*
 * Holds account records grouped by Permissions2 flags. IsLoaded is true when Load22 yields any
 * item for Write, Share or Administer, and the second constructor loads the given records at once.
 */
using System.Collections.Generic;
using System.Linq;
using App.Reports;
using CreditorRegistry;

namespace Persistence
{
	public class PaymentRepository : EnumGroupedCollection<AccountRecord, Permissions2>
	{
		private readonly AccountSet _accounts;

		public override bool IsLoaded => Load22(Permissions2.Write | Permissions2.Share | Permissions2.Administer).Any();

		public PaymentRepository(AccountSet accounts)
		{
			_accounts = accounts;
		}

		public PaymentRepository(AccountSet accounts, IEnumerable<AccountRecord> records)
			: this(accounts)
		{
			Load22(records);
		}
	}
}
