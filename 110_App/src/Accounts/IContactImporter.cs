/*
 * Contract that takes procedure, contact and account ids plus contact details and an amount, and
 * reports success as a bool.
 */
using System;
using DataSync;

namespace Accounts
{
	public interface IContactImporter
	{
		bool Import(Guid procedureId, Guid contactId, Guid accountId, bool isNew, string name, string number, string comment, double amount, bool silent = false);
		void Assign(Guid id, AccountDataSet.TransactionRow transaction);
		bool Validate();
	}
}
