/*
 * Base for the providers that ProviderHost selects by Key. Build records the request key, ShortKey
 * derives its first segment, and FillCollections turns the dialog's rows into record Guids.
 */
using System;
using System.Collections;
using System.Data;
using System.Runtime.InteropServices;

namespace Reports {
	[ComVisible(true)]
	public abstract class ProviderBase {
		private string fullKey;
		public abstract string Key { get; }
		protected static readonly char[] Separators = new char[1] { '.' };
		protected ProviderBase() {
		}
		/// <summary>
		/// Recognises four row types and reads their Guid. Any other row, including null, yields
		/// Guid.Empty.
		/// </summary>
		private static Guid GetRowId(object row) {
			Guid id;
			if (row is global::CreditorRegistry.BankContactCollection.ContactRow) {
				id = (row as global::CreditorRegistry.BankContactCollection.ContactRow).A;
			} else if (row is global::CreditorRegistry.DebtorsDataSet.DebtorsRow) {
				id = (row as global::CreditorRegistry.DebtorsDataSet.DebtorsRow).RecordId;
			} else if (row is global::CreditorRegistry.F.erd) {
				id = (row as global::CreditorRegistry.F.erd).A;
			} else if (row is global::CreditorRegistry.AccountSet.AccountEntry) {
				id = (row as global::CreditorRegistry.AccountSet.AccountEntry).A;
			} else {
				id = Guid.Empty;
			}
			return id;
		}
		/// <summary>
		/// Subclasses call this first to store the key; the base spec itself is null.
		/// </summary>
		public virtual global::Dialogs2.ColumnSpec Build(string key) {
			this.fullKey = key;
			return null;
		}
		public virtual string ShortKey {
			get {
				// Throws NullReferenceException until Build has run. For a key Abc.Def it returns
				// abc.
				return this.fullKey.Split(Separators)[0].ToLower();
			}
		}
		public void FillCollections(global::Dialogs2.IRowSource source, ref object current, ref ICollection items) {
			// current receives the Guid of source.Row(). items receives an ArrayList holding one
			// Guid per row of Filtered(true), with Guid.Empty for unrecognised rows.
			current = GetRowId((object)source.Row());
			ArrayList ids;
			ids = new ArrayList();
			foreach (DataRow row in source.Filtered(true)) {
				ids.Add(GetRowId((object)row));
			}
			items = ids;
		}
	}
}
