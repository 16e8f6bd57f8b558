/*
 * Defines the abstract payment record that incomes and outcomes share. It is a set of plain
 * get/set properties over private fields, plus CopyTo, which writes every payment field into
 * another IAccountTransaction. The Type property reports AccountTransaction here, and each
 * concrete subclass overrides it. Code that dispatches on the kind of record compares against that
 * overridden Type. The fields are hidden from the debugger, so the debugger shows the public
 * properties instead.
 */
using System;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects.Mock;
using OBVEVO.Common.CS.BLL;

namespace GALRIRIX.Economic.Objects.AccountTransactions
{
	/// <summary>
	/// Базовый класс представляющий объект "Платеж"
	/// </summary>
	public abstract class AccountTransaction :GALRIRIX.Economic.Objects.Mock.ObjectItem, IAccountTransaction
	{
        #region IEconomicItem Members  
		/// <summary>
		/// Тип объекта
		/// </summary>
		public override Type Type
		{
			// Subclasses override this, and the Smart transaction writer compares against the
			// overridden value to choose which object to create.
			get { return typeof(AccountTransaction);}
		}

		#endregion

		#region Operation fields
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string doumentNumber;
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string contact;
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string documentType;
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private double amount;
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private DateTime dateDocument;
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private DateTime dateTransaction;
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string basePayment;
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string category;
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private string subCategory;
		
		/// <summary>
		/// This is the target account chosen from the editor's account combo box. On load it is
		/// replaced by the matching list entry, or by the first entry if none matches.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private Import.UIParameter account;

		/// <summary>
		/// This is kept as object, but the editor casts it to UIParameter when loading, so any
		/// non-null value must be a UIParameter.
		/// </summary>
		[System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private object deptorAccount;
		#endregion

		#region OperationFields
		public string DoumentNumber
		{
			get {return doumentNumber;}
			set {doumentNumber = value;}
		}

		public string Contact
		{
			get {return contact;}
			set {contact = value;}
		}

		public string DocumentType
		{
			get {return documentType;}
			set {documentType = value;}
		}

		public double Amount
		{
			get {return amount;}
			set {amount = value;}
		}
		
		public DateTime DateDocument
		{
			get { return dateDocument; }
			set { dateDocument = value; }
		}

		public DateTime DateTransaction
		{
			get { return dateTransaction; }
			set { dateTransaction = value; }
		}

		public string BasePayment
		{
			get { return basePayment; }
			set { basePayment = value; }
		}

		public string Category
		{
			get { return category; }
			set { category = value; }
		}

		public string SubCategory
		{
			get {return subCategory;}
			set { subCategory = value; }
		}

		public Import.UIParameter Account
		{
			get { return account; }
			set { account = value; }
		}

		public object DeptorAccount
		{
			get { return deptorAccount; } 
			set { deptorAccount = value; }
		}

		#endregion

		#region AccountTransaction ctor
		public AccountTransaction():base()
		{}
		#endregion

		#region IAccountTransaction Members

		/// <summary>
		/// Assigns each payment field to the target one by one, including Note inherited from
		/// ObjectItem. GroupName is not copied. A null target throws NullReferenceException on the
		/// first assignment.
		/// </summary>
		public void CopyTo(IAccountTransaction at)
		{
			at.DoumentNumber  = this.DoumentNumber;
			at.Contact  = this.Contact;
			at.DocumentType  = this.DocumentType;
			at.Amount  = this.Amount;
			at.DateDocument  = this.DateDocument;
			at.DateTransaction  = this.DateTransaction;
			at.BasePayment  = this.BasePayment;
			at.Category  = this.Category;
			at.SubCategory  = this.SubCategory;
			at.Note  = this.Note;
			at.DeptorAccount= this.DeptorAccount;
			at.Account= this.Account; 
		}
	
		#endregion
	}
}
