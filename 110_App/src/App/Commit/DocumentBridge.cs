/*
 * Connects the document layer to a contact dataset. CreateSession starts a fresh dataset together
 * with a unit of work that will insert it, CreateDocument and CreateCreditNote add new rows to
 * that dataset, and Find looks up existing rows in the repository by keys derived from the given
 * item. Dataset is assigned only in CreateSession, so that call has to come before any row is
 * created. Store copies values from a document entry's first child view into its row.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Runtime.InteropServices;
using App.Adapters;
using App.Adapters2;
using App.Binding;
using App.Core2;
using App.CreditorDemands;
using App.Data4;
using App.Forms3;
using App.Import2;
using App.Resources;
using App.Schema;
using CreditorRegistry;
using DataAccess;

namespace App.Commit
{
	[ComVisible( true )]
	public class DocumentBridge : IDocument
	{
		public BankContactCollection Dataset;
		IDbConnection connection;
		TimestampSource clock;

		public DocumentBridge(IDbConnection aa)
		{
			clock = new TimestampSource();
			connection = aa;
		}

		/// <summary>
		/// Each call replaces Dataset, so rows added under an earlier session are no longer
		/// reachable through this bridge.
		/// </summary>
		public INode CreateSession()
		{
			Dataset = new BankContactCollection();
			return new DocumentUnitOfWork( this, connection );
		}

		public IClock GetContext()
		{
			return clock;
		}


		public IList GetProcessedCount()
		{
			return null;
		}
		public IFieldItem CreateDocument(INode aa)
		{
			BankContactCollection.ContactRow row = AddressRepository.NewAddressRow( Dataset );
			// The CreditorGroup.B GUID here, and CreditorGroup.A for credit notes, is the only
			// difference between the two kinds of new row.
			row.a = RecordHelper.GetEnumGuid( RecordHelper.CreditorGroup.B );
			Dataset.A.A( row );

			return new DocumentEntry( row );
		}

		public IListItem CreateCreditNote(INode aa)
		{
			BankContactCollection.ContactRow row = AddressRepository.NewAddressRow( Dataset );
			row.a = RecordHelper.GetEnumGuid( RecordHelper.CreditorGroup.A );
			Dataset.A.A( row );

			ReturnEntry entry = new ReturnEntry( row );
			return entry;
		}

		/// <summary>
		/// An IListItem input yields a ReturnEntry and any other input a DocumentEntry. The result
		/// is null when no row matches.
		/// </summary>
		public ITypeProvider Find(ITypeProvider aa)
		{
			bool flag = typeof(IListItem).IsAssignableFrom(aa.GetErrorCount());
			string text = string.Empty;
			string text2 = string.Empty;

			this.ExtractKeys((IReportable2)aa, ref text, ref text2);


			BankContactCollection.ContactRow row = this.FindRow(text, text2);
			ITypeProvider result;
			if (row == null)
			{
				result = null;
			}
			else if (flag)
			{
				result = new ReturnEntry(row);
			}
			else
			{
				result = new DocumentEntry(row);
			}
			return result;
		}

		/// <summary>
		/// For non-list items the first key is Category. For list items it is Category, Reason and
		/// Classification, each trimmed and joined by the StringTable.d separator, with empty parts
		/// skipped: Category " Acme ", Reason "Late" and Classification "" give "Acme" + separator
		/// + "Late". The second key is the Header text in both cases.
		/// </summary>
		private void ExtractKeys(IReportable2 aa, ref string res, ref string code)
		{
			if (!typeof(IListItem).IsAssignableFrom(aa.GetErrorCount()))
			{
				IFieldItem item = (IFieldItem)aa;
				res = item.Category();
				code = ((ITextFields)item).Header();
				return;
			}
			IListItem note = (IListItem)aa;
			if (!string.IsNullOrEmpty(note.Category()))
			{
				res = note.Category().Trim();
			}
			if (!string.IsNullOrEmpty(note.Reason()))
			{
				res += StringTable.d() + note.Reason().Trim();
			}
			if (!string.IsNullOrEmpty(note.Classification()))
			{
				res += StringTable.d() + note.Classification().Trim();
			}
			res = res.Trim();
			code = ((ITextFields)note).Header();
		}

		/// <summary>
		/// Tries the text key first. Only when that finds nothing and the code is not blank does it
		/// fall back to LoadByEmail. The first row found is returned, or null when neither search
		/// yields rows.
		/// </summary>
		private BankContactCollection.ContactRow FindRow(string res, string code)
		{
			BankContactCollection contacts = AddressRepository.FindByOwnerText(res, Guid.Empty, null);
			if (contacts == null || contacts.A.ab == 0)
			{
				if (code != null && code.Trim().Length > 0)
				{
					contacts = AddressRepository.LoadByEmail(code, Guid.Empty);
				}
			}

			BankContactCollection.ContactRow row;
			if (contacts == null || contacts.A.ab == 0)
			{
				row = null;
			}
			else
			{
				row = contacts.A[ 0 ];
			}
			return row;
		}

		public IList GetEntries()
		{

			return null;
		}

		public bool IsAvailable()
		{
			return true;
		}

		public void IsAvailable(bool aa)
		{
		}

		public IList GetCodes()
		{
			return null;
		}

		public IDisplayTextProvider Create(ITypeProvider aa, string name, string value)
		{
			return null;
		}

		public void Apply(ReportRow row)
		{
		}

		/// <summary>
		/// Only a DocumentEntry with at least one child is changed. Deeper values are copied only
		/// when the sheet, and then its address, are not null.
		/// </summary>
		public void Store(ITypeProvider aa)
		{
			bool flag = aa is DocumentEntry;
			if (flag)
			{
				DocumentEntry entry = (DocumentEntry)aa;
				if (entry.Children().Count > 0)
				{
					IRecordView view = (IRecordView)entry.Children()[ 0 ];
					entry.Remark(view.Caption());
					bool flag2 = view.Sheet() != null;
					if (flag2)
					{
						entry.Currency(view.Sheet().f());
						bool flag3 = view.Sheet().Address() != null;
						if (flag3)
						{
							entry.Discount(view.Sheet().Address().A());
							entry.Total(view.Sheet().Address().a());
							entry.Tax(view.Sheet().Address().B());
						}
					}
				}
			}
		}
	}
}
