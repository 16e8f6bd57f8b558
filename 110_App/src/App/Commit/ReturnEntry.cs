/*
 * Adapter for a credit-note contact row that adds reason, category and classification columns,
 * plus a lazily created DateField for person details. DocumentBridge.ExtractKeys builds its lookup
 * key for list items from those three columns. Date always returns null, and the remaining setters
 * discard their input.
 */
using System;
using System.Runtime.InteropServices;
using App.Adapters;
using App.Adapters2;
using App.Binding;
using App.Controls;
using App.Dialogs;
using CreditorRegistry;

namespace App.Commit
{
	[ComVisible( true )]
	public class ReturnEntry : EntryBase, IListItem, IProfileSource, IMeetingInfo, ILabeledValue
	{
		DateField profile;
		public ReturnEntry(BankContactCollection.ContactRow aa) : base( aa )
		{
		}

		/// <summary>
		/// Built on the first call and reused, so every call returns the same DateField over this
		/// row.
		/// </summary>
		public IPersonRecord Profile()
		{
			bool flag = this.profile == null;
			if (flag)
			{
				this.profile = new DateField(this.entry);
			}
			return this.profile;
		}

		public string Reason()
		{
			return this.entry.B;
		}

		public void Reason(string aa)
		{
			this.entry.B = aa;
		}

		public string Category()
		{
			return this.entry.b;
		}

		public void Category(string aa)
		{
			this.entry.b = aa;
		}

		public string Classification()
		{
			return this.entry.C;
		}

		public void Classification(string aa)
		{
			this.entry.C = aa;
		}

		public DateTime? Date()
		{
			return new DateTime?();
		}

		public void Deadline(DateTime? aa)
		{
		}

		public string Caption()
		{
			return string.Empty;
		}

		public void Caption(string aa)
		{
		}

		public string GetLabel()
		{
			return string.Empty;
		}

		public void SetLabel(string aa)
		{
		}

		public string Comment()
		{
			return string.Empty;
		}

		public void Comment(string aa)
		{
		}
	}
}
