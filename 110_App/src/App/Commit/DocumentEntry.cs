/*
 * Adapter for a document contact row that adds category, location, title, description, currency
 * and amount columns on top of the shared base. Its Children list starts empty.
 * DocumentBridge.Store reads the list's first item to fill the remark, currency, discount, total
 * and tax columns. Barcode, Lookup and Current return fixed values or ignore their input.
 */
using System.Collections;
using System.Runtime.InteropServices;
using App.Adapters;
using App.Adapters2;
using App.Binding;
using App.Controls;
using App.Formats;
using CreditorRegistry;

namespace App.Commit
{
	[ComVisible( true )]
	public class DocumentEntry : EntryBase, IFieldItem, IContactRecord, ISettingsNode, IExtendedItem
	{
		IList children;

		public DocumentEntry(BankContactCollection.ContactRow ad) : base( ad )
		{
		}



		/// <summary>
		/// Uses column b, the same column that ReturnEntry.Category uses, so both kinds of entry
		/// keep their category in one place.
		/// </summary>
		public string Category()
		{
			return this.entry.b;
		}

		public void Category(string ad)
		{
			this.entry.b = ad;
		}

		public string Location()
		{
			return this.entry.x;
		}

		public void Location(string ad)
		{
			this.entry.x = ad;
		}

		public string Barcode()
		{
			return string.Empty;
		}

		public void Barcode(string ad)
		{
		}

		public string GetTitle()
		{
			return this.entry.J;
		}

		public void SetTitle(string ad)
		{
			this.entry.J = ad;
		}

		public string GetDescription()
		{
			return this.entry.N;
		}

		public void SetDescription(string ad)
		{
			this.entry.N = ad;
		}

		public IRecordView Lookup(IDetailsProvider ad)
		{
			return null;
		}

		/// <summary>
		/// Created on the first call and kept, so items added to the returned list persist for
		/// later calls.
		/// </summary>
		public IList Children()
		{
			if (this.children == null)
			{
				this.children = new ArrayList();
			}
			return this.children;
		}

		public IRecordView Current2()
		{
			return null;
		}

		public void Current(IRecordView ad)
		{
		}

		public string Currency()
		{
			return this.entry.j;
		}

		public void Currency(string ad)
		{
			this.entry.j = ad;
		}

		public string Tax()
		{
			return this.entry.p;
		}

		public void Tax(string ad)
		{
			this.entry.p = ad;
		}

		public string Discount()
		{
			return this.entry.K;
		}

		public void Discount(string ad)
		{
			this.entry.K = ad;
		}

		public string Total()
		{
			return this.entry.k;
		}

		public void Total(string ad)
		{
			this.entry.k = ad;
		}

		public string Remark()
		{
			return this.entry.L;
		}

		public void Remark(string ad)
		{
			this.entry.L = ad;
		}
	}
}
