/*
 * Adapts one ledger transaction row to the entity-handle interface, reading and writing its
 * columns directly. Setters change the row in place, so edits show up in the session Ledger that
 * owns the row. The session is used only to create an account when an owner item names one that
 * has no key.
 */
using System;
using System.Runtime.InteropServices;

namespace App.Commit
{
	[ComVisible(true)]
	public class RecordBinder : global::App.Adapters2.EntityHandle
	{
		protected global::DataSync.AccountDataSet.TransactionRow row;

		protected RecordSession session;

		public RecordBinder(global::DataSync.AccountDataSet.TransactionRow transactionRow, RecordSession recordSession)
		{
			row = transactionRow;
			session = recordSession;
		}

		public void Bind(global::App.Core2.INode node)
		{
		}

		public void Accept(global::App.Core2.INode node)
		{
		}

		public Type GetErrorCount()
		{
			return GetType();
		}

		public string Name3()
		{
			return row.Title;
		}

		public void Name4(string value)
		{
			row.Title = value;
		}

		public string Name()
		{
			return row.Title;
		}

		public void Name(string value)
		{
			row.Title = value;
		}

		public double GetAmount()
		{
			return Convert.ToDouble(row.Fee);
		}

		/// <summary>
		/// Rows with Amount 2, as ExpenseRecordBinder sets, store the value negated. SetAmount(50)
		/// on such a row stores Fee -50, and GetAmount then returns -50.
		/// </summary>
		public void SetAmount(double value)
		{
			if (row.Amount == 2)
			{
				value *= -1.0;
			}
			row.Fee = new decimal(value);
		}

		public string GetReference()
		{
			return row.ReferenceNumber;
		}

		public void SetReference(string value)
		{
			row.ReferenceNumber = value;
		}

		public string GetPayee()
		{
			return row.Payee;
		}

		public void SetPayee(string value)
		{
			row.Payee = value;
		}

		public string GetMemo()
		{
			return row.Memo;
		}

		public void SetMemo(string value)
		{
			row.Memo = value;
		}

		public DateTime GetDate()
		{
			return row.Date;
		}

		public void SetDate(DateTime value)
		{
			// Only dates after DateTime.MinValue are kept; MinValue itself is replaced by today's
			// date with no time part.
			if (DateTime.Compare(value, DateTime.MinValue) > 0)
			{
				row.Date = value;
			}
			else
			{
				row.Date = DateTime.Now.Date;
			}
		}

		public DateTime GetDueDate()
		{
			return row.DueDate;
		}

		public void SetDueDate(DateTime value)
		{
			if (DateTime.Compare(value, DateTime.MinValue) > 0)
			{
				row.DueDate = value;
			}
			else
			{
				row.DueDate = DateTime.Now.Date;
			}
		}

		public string GetReceipt()
		{
			return row.Receipt;
		}

		public void SetReceipt(string value)
		{
			row.Receipt = value;
		}

		public string GetCode()
		{
			return row.Code;
		}

		public void ReplaceCode(string value)
		{
			row.Code = value;
		}

		public string GetNotes()
		{
			return row.Notes;
		}

		public void SetNotes(string value)
		{
			row.Notes = value;
		}

		public object GetOwner()
		{
			return null;
		}

		public void AssignOwnerKey(object value)
		{
			// The exact-type check rejects subclasses of SettingsStore. A null primary value
			// becomes Guid.Empty, and a primary value that is not a Guid throws on unboxing.
			if (value != null && value.GetType() == typeof(global::App.Import2.SettingsStore))
			{
				object key = ((global::App.Import2.SettingsStore)value).ReadPrimary();
				row.Reference = key == null ? Guid.Empty : (Guid)key;
			}
		}

		public global::App.Import2.SettingsStore GetOwnerItem()
		{
			return null;
		}

		/// <summary>
		/// Resolves the row's AccountId. A non-empty Guid primary value is used directly; otherwise
		/// a non-empty primary text is looked up, or added as an account, in the session's ledger.
		/// A null item, or one with neither, leaves the row unchanged.
		/// </summary>
		public void AssignOwnerItem(global::App.Import2.SettingsStore item)
		{
			if (item != null)
			{
				object key = item.ReadPrimary();
				if ((key == null ? Guid.Empty : (Guid)key) != Guid.Empty)
				{
					object accountKey = item.ReadPrimary();
					row.AccountId = accountKey == null ? Guid.Empty : (Guid)accountKey;
				}
				else if (!string.IsNullOrEmpty(item.ReadPrimaryText()))
				{
					global::DataSync.AccountDataSet.AccountRow account = session.FindOrCreateAccount(item.ReadPrimaryText());
					row.AccountId = account.AccountId;
				}
			}
		}
	}
}
