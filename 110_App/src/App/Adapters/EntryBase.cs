/*
 * Base adapter that exposes one contact row through several interfaces and reads and writes the
 * row's columns directly. Address and contact details come back as wrapper objects over the same
 * row, created lazily, so edits made through them land in that row too. Subclasses add the columns
 * specific to a document or a return. Several members here return fixed empty values, and some
 * setters ignore their input.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using App.Adapters2;
using App.Binding;
using App.Calendar.Services;
using App.Commit;
using App.Controls;
using App.Core2;
using App.Forms3;
using App.Import2;
using CreditorRegistry;


namespace App.Adapters
{
	[ComVisible( true )]
	public class EntryBase : IMarkable, App.Forms3.y, IListProvider, INameHolder, IReportable2, ITextFields, IAliasSource
	{
		protected BankContactCollection.ContactRow entry;
		protected AddressFields addressFields;
		protected ContactFields contactFields;

		/// <summary>
		/// Wrapping a row sets its q flag to true, so just constructing an adapter already changes
		/// the row.
		/// </summary>
		public EntryBase(BankContactCollection.ContactRow aa)
		{
			this.entry = aa;
			this.entry.q = true;
		}

		public void Attach(INode aa)
		{
		}

		public void Accept(INode aa)
		{
		}

		public string Code()
		{
			return this.entry.D;
		}

		public void Marker(string aa)
		{
			this.entry.D = aa;
		}

		/// <summary>
		/// Created on the first call and cached, so every later call returns the same wrapper.
		/// </summary>
		public IDetailItem GetSection()
		{
			bool flag = this.contactFields == null;
			if (flag)
			{
				this.contactFields = new ContactFields(this.entry);
			}
			return this.contactFields;
		}

		public IDetailItem Address()
		{
			bool flag = this.addressFields == null;
			if (flag)
			{
				this.addressFields = new AddressFields(this.entry);
			}
			return this.addressFields;
		}

		/// <summary>
		/// Shares the addressFields cache with Address, so both methods hand back one and the same
		/// object.
		/// </summary>
		public IDetailItem AddressInfo()
		{
			bool flag = this.addressFields == null;
			if (flag)
			{
				this.addressFields = new AddressFields(this.entry);
			}
			return this.addressFields;
		}

		public IList GetProcessedCount()
		{
			return new ArrayList();
		}

		public string Name3()
		{
			return this.entry.e;
		}

		public void Name4(string aa)
		{
			this.entry.e = aa;
		}

		public string GetReference()
		{
			return this.entry.t;
		}

		public void SetReference(string aa)
		{
			this.entry.t = aa;
		}
		/// <summary>
		/// Returns the runtime type. DocumentBridge.Find and ExtractKeys test it against IListItem
		/// to tell a ReturnEntry from a DocumentEntry.
		/// </summary>
		public Type GetErrorCount()
		{
			return this.GetType();
		}

		public string Header()
		{
			return this.entry.i;
		}

		public void Header(string aa)
		{
			this.entry.i = aa;
		}

		public string Footer()
		{
			return string.Empty;
		}

		public void Footer(string aa)
		{
		}

		public string Subtitle()
		{
			return string.Empty;
		}

		public void Subtitle(string aa)
		{
		}

		public string Summary()
		{
			return string.Empty;
		}

		public void Remarks(string aa)
		{
		}

		public string Notes()
		{
			return string.Empty;
		}

		public void Notes(string aa)
		{
		}


		public IRecipientContact Alias()
		{
			return new ShippingInfo();
		}
	}
}
