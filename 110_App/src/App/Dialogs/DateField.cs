/*
 * Person details over a contact row, where the middle-name column v also collects a birth date and
 * any appended names.
 */
using System;
using System.Runtime.InteropServices;
using App.Binding;
using App.Resources;
using CreditorRegistry;

namespace App.Dialogs
{
	[ComVisible( true )]
	public class DateField : IPersonRecord
	{
		BankContactCollection.ContactRow entry;

		public DateField(BankContactCollection.ContactRow aa)
		{
			this.entry = aa;
		}

		public DateTime? BirthDate()
		{
			return new DateTime?();
		}

		/// <summary>
		/// Only a value later than DateTime.MinValue is stored, written as its short date string
		/// placed in front of v with the separator. The getter still returns null.
		/// </summary>
		public void BirthDate(DateTime? aa)
		{
			if (aa != null && DateTime.Compare(aa.Value, DateTime.MinValue) > 0)
			{
				this.entry.v = (aa.Value.ToShortDateString() + StringTable.d() + this.entry.v).Trim();
			}
		}

		public string GivenName()
		{
			return this.entry.V;
		}

		public void GivenName(string aa)
		{
			this.entry.V = aa;
		}

		public string Surname()
		{
			return this.entry.u;
		}

		public void Surname(string aa)
		{
			this.entry.u = aa;
		}

		public string MiddleName()
		{
			return this.entry.v;
		}

		public void MiddleName(string aa)
		{
			// Appends rather than replaces: v "Ann" plus "Lee" becomes "Ann" + separator + "Lee",
			// trimmed.
			this.entry.v = (this.entry.v + StringTable.d() + aa).Trim();
		}
	}
}
