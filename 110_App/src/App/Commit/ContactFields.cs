/*
 * Edits the phone, email, fax and mobile columns of a contact row in place. Each setter skips null
 * or empty input, so Phone(null) keeps the stored number instead of clearing it.
 */
using System.Runtime.InteropServices;
using App.Adapters2;
using CreditorRegistry;

namespace App.Commit
{
	[ComVisible( true )]
	public class ContactFields : IDetailItem
	{
		BankContactCollection.ContactRow entry;

		public ContactFields(BankContactCollection.ContactRow aa)
		{
			entry = aa;
		}

		public string Phone()
		{
			return entry.s;
		}

		public void Phone(string aa)
		{
			if (!string.IsNullOrEmpty(aa))
				entry.s = aa;
		}
		public string Email()
		{
			return entry.X;
		}

		public void Email(string aa)
		{
			if (!string.IsNullOrEmpty(aa))
				entry.X = aa;
		}

		public string Fax()
		{
			return entry.T;
		}

		public void Fax(string aa)
		{
			if (!string.IsNullOrEmpty(aa))
				entry.T = aa;
		}

		public string Mobile()
		{
			return entry.S;
		}

		public void Mobile(string aa)
		{
			if (!string.IsNullOrEmpty(aa))
				entry.S = aa;
		}
	}
}
