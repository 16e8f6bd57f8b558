/*
 * Abstract transaction-style record holding payee, reference, memo, amount, two dates, receipt,
 * code, notes and two owner links, each with a plain getter and setter. CopyTo pushes all of
 * these, plus the secondary name, onto another EntityHandle; ItemSetBinder uses it this way to
 * fill freshly created records from a source. Subclasses override GetErrorCount so the binder can
 * tell them apart.
 */
namespace App.Commit
{
	public abstract class Item : global::App.Adapters2.ItemBase, global::App.Adapters2.EntityHandle, global::App.Forms3.IEditableRecord, global::App.Import2.ITypeProvider, global::App.Import2.INameHolder, global::App.Core2.IDetachable, global::App.Core2.IItemVisitor, global::App.Import2.INamedItem
	{
		
		
		private string payee;
		
		private string reference;
		
		private string memo;
		
		/// <summary>
		/// Stored exactly as set, sign included; ItemSetBinder and ItemEditor apply Math.Abs on
		/// their side.
		/// </summary>
		private double amount;
		
		private System.DateTime date;
		
		private System.DateTime dueDate;
		
		private string receipt;
		
		private string code;
		
		private string notes;
		
		/// <summary>
		/// Option object chosen in the editor's list. CopyTo passes on the same reference.
		/// </summary>
		private global::App.Import2.SettingsStore ownerItem;
		
		/// <summary>
		/// Typed as object here, but ItemEditor.LoadItem casts it to SettingsStore, so only null or
		/// a SettingsStore can be shown there.
		/// </summary>
		private object ownerKey;
		
		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public override System.Type GetErrorCount()
		{
			// Fallback tag for the abstract base. CreditEntry and DebitEntry return their own
			// types, which ItemSetBinder compares for exact equality.
			return typeof(global::App.Commit.Item);
		}
		
		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public string GetPayee()
		{
			return payee;
		}
		
		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public string GetReference()
		{
			return reference;
		}
		
		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public string GetMemo()
		{
			return this.memo;
		}
		
		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public double GetAmount()
		{
			return amount;
		}
		
		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public System.DateTime GetDate()
		{
			return date;
		}
		
		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public System.DateTime GetDueDate()
		{
			return dueDate;
		}
		
		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public string GetReceipt()
		{
			return receipt;
		}
		
		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public string GetCode()
		{
			return this.code;
		}
		
		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public string GetNotes()
		{
			return this.notes;
		}
		
		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public global::App.Import2.SettingsStore GetOwnerItem()
		{
			return ownerItem;
		}
		
		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public object GetOwner()
		{
			return ownerKey;
		}

		
		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public void SetPayee(string value)
		{
			payee	=	value;
		}

		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public void SetReference(string value)
		{
			reference	=	value;
		}

		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public void SetMemo(string value)
		{
			this.memo	=	value;
		}

		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public void SetAmount(double value)
		{
			amount	=	value;
		}

		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public void SetDate(System.DateTime value)
		{
			date	=	value;
		}

		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public void SetDueDate(System.DateTime value)
		{
			dueDate	=	value;
		}

		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public void SetReceipt(string value)
		{
			receipt	=	value;
		}

		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public void ReplaceCode(string value)
		{
			this.code	=	value;
		}

		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public void SetNotes(string value)
		{
			this.notes	=	value;
		}

		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public void AssignOwnerItem(global::App.Import2.SettingsStore value)
		{
			ownerItem	=	value;
		}

		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public void AssignOwnerKey(object value)
		{
			ownerKey	=	value;
		}

		
		public					Item()
						{
		}
		
		/// <summary>
		/// Copies every field, so the target ends with the same values. The owner key and owner
		/// item are passed as references, so afterwards both records point to the same objects.
		/// </summary>
		public void CopyTo(global::App.Adapters2.EntityHandle target)
		{
			target.SetPayee(this.GetPayee());
			target.SetReference(this.GetReference());
			target.SetMemo(this.GetMemo());
			target.SetAmount(this.GetAmount());
			// Dates are copied as values, including default(DateTime) if they were never set.
			target.SetDate(this.GetDate());
			target.SetDueDate(this.GetDueDate());
			target.SetReceipt(this.GetReceipt());
			target.ReplaceCode(this.GetCode());
			target.SetNotes(this.GetNotes());
			((global::App.Import2.INameHolder)target).Name4(this.Name3());
			target.AssignOwnerKey(this.GetOwner());
			target.AssignOwnerItem(this.GetOwnerItem());
		}
	}
}
