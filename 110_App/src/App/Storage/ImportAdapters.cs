/*
 * Wraps contact rows of a BankContactCollection so an importer can fill them through the
 * IAccountRow and IContactRow interfaces. ImportSession creates a new row in its own collection
 * for each CreateDocument or CreateCreditNote call, adds it immediately, and keeps the adapters in
 * creation order in its entries list. Both adapters expose the row's four address parts as an
 * ImportRecord through ToRecord; the remaining interface members return empty values or null, or
 * do nothing.
 */
using System;
using System.Collections;
using App.Adapters2;
using App.Core2;
using App.CreditorDemands;
using App.Import2;
using App.Resources;
using App.Views3;
using CreditorRegistry;
using DataAccess;

namespace App.Storage
{
	[System.Runtime.InteropServices.ComVisible(true)]
	public class ImportAdapters
	{
		/// <summary>
		/// Plain holder for four strings, each initialised from StringTable.EmptyText.
		/// </summary>
		public class ImportRecord : RecordBase
		{
			private string code;
			private string kind;
			private string description;
			private string note;
			public ImportRecord()
			{
				this.code = StringTable.EmptyText();
				this.kind = StringTable.EmptyText();
				this.description = StringTable.EmptyText();
				this.note = StringTable.EmptyText();
			}
			public string Note
			{
				get
				{
					return this.note;
				}
				set
				{
					this.note = value;
				}
			}
			public string Kind
			{
				get
				{
					return this.kind;
				}
				set
				{
					this.kind = value;
				}
			}
			public string Description
			{
				get
				{
					return this.description;
				}
				set
				{
					this.description = value;
				}
			}
			public string Code
			{
				get
				{
					return this.code;
				}
				set
				{
					this.code = value;
				}
			}
		}
		/// <summary>
		/// Only Reference, Title and ToRecord touch the wrapped row.
		/// </summary>
		public class AccountRowAdapter : IAccountRow
		{
			private BankContactCollection.ContactRow row;
			public AccountRowAdapter(BankContactCollection.ContactRow row)
			{
				this.row = row;
			}
			/// <summary>
			/// Reads DisplayName but writes Name, so a value set here is not necessarily the value
			/// read back; Title behaves the same way.
			/// </summary>
			public string Reference
			{
				get
				{
					return this.row.DisplayName;
				}
				set
				{
					this.row.Name = value;
				}
			}
			/// <summary>
			/// Remark, Tag and Marker always read as empty and discard assignments.
			/// </summary>
			public string Remark
			{
				get
				{
					return string.Empty;
				}
				set
				{
				}
			}
			public string Title
			{
				get
				{
					return this.row.DisplayName;
				}
				set
				{
					this.row.Name = value;
				}
			}
			public string Tag
			{
				get
				{
					return string.Empty;
				}
				set
				{
				}
			}
			public string Marker
			{
				get
				{
					return string.Empty;
				}
				set
				{
				}
			}
			/// <summary>
			/// Maps AddressPart1 to Code, AddressPart2 to Description, AddressPart3 to Note and
			/// AddressPart4 to Kind, creating a new record on each read.
			/// </summary>
			public RecordBase ToRecord
			{
				get
				{
					return new ImportAdapters.ImportRecord
					{
						Code = this.row.AddressPart1, Description = this.row.AddressPart2, Note = this.row.AddressPart3, Kind = this.row.AddressPart4
					};
				}
			}
			public void ApplyItem2(INode node)
			{
			}
			public void ApplyItem(INode node)
			{
			}
			/// <summary>
			/// Returns the adapter's own runtime type, not the row's.
			/// </summary>
			public Type ItemType
			{
				get
				{
					return this.GetType();
				}
			}
			public IList Children
			{
				get
				{
					return null;
				}
			}
		}
		/// <summary>
		/// Street and City read and write the row's FirstName and MiddleName, and Name passes
		/// straight through.
		/// </summary>
		public class ContactRowAdapter : IContactRow
		{
			private BankContactCollection.ContactRow row;
			public ContactRowAdapter(BankContactCollection.ContactRow row)
			{
				this.row = row;
			}
			public string Street
			{
				get
				{
					return this.row.FirstName;
				}
				set
				{
					this.row.FirstName = value;
				}
			}
			public string City
			{
				get
				{
					return this.row.MiddleName;
				}
				set
				{
					this.row.MiddleName = value;
				}
			}
			public string Name
			{
				get
				{
					return this.row.Name;
				}
				set
				{
					this.row.Name = value;
				}
			}
			public string Tag
			{
				get
				{
					return string.Empty;
				}
				set
				{
				}
			}
			public string Marker
			{
				get
				{
					return string.Empty;
				}
				set
				{
				}
			}
			public RecordBase ToRecord
			{
				get
				{
					return new ImportAdapters.ImportRecord
					{
						Code = this.row.AddressPart1, Description = this.row.AddressPart2, Note = this.row.AddressPart3, Kind = this.row.AddressPart4
					};
				}
			}
			public void ApplyItem2(INode node)
			{
			}
			public void ApplyItem(INode node)
			{
			}
			public Type ItemType
			{
				get
				{
					return this.GetType();
				}
			}
			public IList Children
			{
				get
				{
					return null;
				}
			}
		}
		/// <summary>
		/// Owns one BankContactCollection shared by all rows it creates; nothing in this class
		/// saves that collection.
		/// </summary>
		public class ImportSession : IDocument
		{
			private ArrayList entries;
			private BankContactCollection contacts;
			public ImportSession()
			{
				this.entries = new ArrayList();
				this.contacts = new BankContactCollection();
			}
			/// <summary>
			/// Each call adds a new row to the shared collection before wrapping it, and the
			/// adapter is also appended to entries.
			/// </summary>
			public IAccountRow CreateDocument(INode node)
			{
				BankContactCollection.ContactRow row = AddressRepository.NewAddressRow(this.contacts);
				this.contacts.Contacts.Add(row);
				ImportAdapters.AccountRowAdapter adapter = new ImportAdapters.AccountRowAdapter(row);
				this.entries.Add(adapter);
				return adapter;
			}
			public IContactRow CreateCreditNote(INode node)
			{
				BankContactCollection.ContactRow row = AddressRepository.NewAddressRow(this.contacts);
				this.contacts.Contacts.Add(row);
				ImportAdapters.ContactRowAdapter adapter = new ImportAdapters.ContactRowAdapter(row);
				this.entries.Add(adapter);
				return adapter;
			}
			/// <summary>
			/// Returns the live list itself, so rows created later also appear in it.
			/// </summary>
			public IList GetEntries
			{
				get
				{
					return this.entries;
				}
			}
			/// <summary>
			/// Find, CreateSession, GetProcessedCount, GetCodes and Create return null, and Apply
			/// and Store do nothing.
			/// </summary>
			public ITypeProvider Find(ITypeProvider provider)
			{
				return null;
			}
			public INode CreateSession()
			{
				return null;
			}
			/// <summary>
			/// A new SystemTimeSource is created on every read.
			/// </summary>
			public IClock GetContext
			{
				get
				{
					return new SystemTimeSource();
				}
			}
			/// <summary>
			/// Always reads false, and assignments are ignored.
			/// </summary>
			public bool IsAvailable
			{
				get
				{
					return false;
				}
				set
				{
				}
			}
			public IList GetProcessedCount
			{
				get
				{
					return null;
				}
			}
			public IList GetCodes
			{
				get
				{
					return null;
				}
			}
			public IDisplayTextProvider Create(ITypeProvider provider, string first, string second)
			{
				return null;
			}
			public void Apply(ReportRow row)
			{
			}
			public void Store(ITypeProvider provider)
			{
			}
		}
	}
}
