/*
 * An abstract account-transaction record: plain get/set storage for a document's number, type,
 * dates, contact, amount, base payment, category, subcategory, target account and debtor account,
 * with Note inherited from ObjectItem. Income and Outcome only override Type. The commit writer
 * checks Type to choose the matching Add method on the original home, then calls CopyTo to move
 * every field onto the new record.
 */
using System;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects.Mock;

namespace GALRIRIX.Economic.Objects.AccountTransactions
{
	public abstract class AccountTransaction : ObjectItem, IAccountTransaction
	{
		/// <summary>
		/// Returns the abstract base type. Subclasses override it so that an exact typeof
		/// comparison can tell Income from Outcome.
		/// </summary>
		public override Type Type
		{
			get
			{
				return typeof(AccountTransaction);
			}
		}
		#region Свойтства

		#region IAccountTransaction Members
		private string m_DoumentNumber;
		public string DoumentNumber
		{
			get
			{
				return m_DoumentNumber;
			}
			set
			{
				m_DoumentNumber = value;
			}
		}
		private string m_Contact;
		public string Contact
		{
			get
			{
				return m_Contact;
			}
			set
			{
				m_Contact = value;
			}
		}
		private string m_DocumentType;
		public string DocumentType
		{
			get
			{
				return m_DocumentType;
			}
			set
			{
				m_DocumentType = value;
			}
		}
		/// <summary>
		/// Stored exactly as assigned, sign included. The editor shows its absolute value, and the
		/// commit writer forces it non-negative after copying.
		/// </summary>
		private double m_Amount;
		public double Amount
		{
			get
			{
				return m_Amount;
			}
			set
			{
				m_Amount = value;
			}
		}
		private DateTime m_DateDocument;
		public DateTime DateDocument
		{
			get
			{
				return m_DateDocument;
			}
			set
			{
				m_DateDocument = value;
			}
		}
		private DateTime m_DateTransaction;
		public DateTime DateTransaction
		{
			get
			{
				return m_DateTransaction;
			}
			set
			{
				m_DateTransaction = value;
			}
		}
		private string m_BasePayment;
		public string BasePayment
		{
			get
			{
				return m_BasePayment;
			}
			set
			{
				m_BasePayment = value;
			}
		}
		private string m_Category;
		public string Category
		{
			get
			{
				return m_Category;
			}
			set
			{
				m_Category = value;
			}
		}
		private string m_Subcategory;
		public string SubCategory
		{
			get
			{
				return m_Subcategory;
			}
			set
			{
				m_Subcategory = value;
			}
		}
		private UIParameter m_Account;
		public UIParameter Account
		{
			get
			{
				return m_Account;
			}
			set
			{
				m_Account = value;
			}
		}
		/// <summary>
		/// Untyped. The editor round-trips it through the debtor text box's Tag, so the stored
		/// object is written back as is.
		/// </summary>
		private object m_DeptorAccount;
		public object DeptorAccount
		{
			get
			{
				return m_DeptorAccount;
			}
			set
			{
				m_DeptorAccount = value;
			}
		}

		public AccountTransaction()
		{
		}
		#endregion

		#endregion

		#region IAccountTransaction Members
		/// <summary>
		/// Assigns field by field, including Note from ObjectItem but not GroupName. Account and
		/// DeptorAccount are reference assignments, so source and target end up holding the same
		/// objects.
		/// </summary>
		public void CopyTo(IAccountTransaction at)
		{
			at.DoumentNumber = DoumentNumber;
			at.Contact = Contact;
			at.DocumentType = DocumentType;
			at.Amount = Amount;
			at.DateDocument = DateDocument;
			at.DateTransaction = DateTransaction;
			at.BasePayment = BasePayment;
			at.Category = Category;
			at.SubCategory = SubCategory;
			at.Note = Note;
			at.DeptorAccount = DeptorAccount;
			at.Account = Account;
		}

		#endregion
	}
}
