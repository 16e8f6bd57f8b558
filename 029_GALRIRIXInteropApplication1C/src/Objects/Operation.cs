/*
 * Wraps an operation object and lets the caller select, walk, edit and write its entries by
 * forwarding to GetProperty, SetProperty and InvokeMethod under English names. The document, the
 * currency and the debit and credit sides each get one lazily created wrapper, which is reused and
 * passed the newly read property through Update on every get. Every bool result is converted from
 * a number by TypesUtils.DoubleToBool, and counts and numbers are unboxed as double and then
 * truncated to int. Entry hands back this same wrapper after GetEntryByNumber succeeds, not a
 * copy.
 */
using System;
using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.Interop.Application1C.Objects
{
	/// <summary>
	/// Предоставляет свойства и методы хозяйственной операции в проводках
	/// </summary>
	internal class Operation:BaseObject,IOperation
	{
		#region fields

		/// <summary>
		/// Cached wrapper for the Document property; GetDocument does not use it.
		/// </summary>
		private Document doc_cashed;
		private Reference refer_cash;
		/// <summary>
		/// Debit and Credit keep separate wrappers, so reading one side never replaces the object
		/// returned for the other.
		/// </summary>
		private DebitCredit debit_cach;
		private DebitCredit creadit_cach;
		#endregion
		#region IOperation Members

		public Operation(object parent):base(parent){}

		public DateTime OperDate
		{
			get { return (DateTime)GetProperty("OperDate");}
			set { SetProperty("OperDate",value);}
		}
		public double OperSum
		{
			get { return (double)GetProperty("OperSum");   }
			set { SetProperty("OperSum",value);   }
		}

		public IDocument Document
		{
			get 
			{
				if(doc_cashed==null)
					doc_cashed=new Document(this);
				return (IDocument)doc_cashed.Update(GetProperty("Document"));
			}
		}
		public double Sum
		{
			get { return (double)GetProperty("Sum");}
			set { SetProperty("Sum",value);   }
		}
		public IReference Currency
		{
			get 
			{
				if(refer_cash==null)
					refer_cash=new Reference(this);
				return (IReference)refer_cash.Update(GetProperty("Currency"));
			}
			// The currency can only be read; any assignment throws NotSupportedException.
			set { throw new NotSupportedException();}
		}
		public double CurSum
		{
			get { return (double)GetProperty("CurSum"); }
			set { SetProperty("CurSum",value); }
		}
		public double Amount
		{
			get { return (double)GetProperty("Amount");}
			set { SetProperty("Amount",value); }
		}
		public IDebitCredit Debit
		{
			get
			{
				if(debit_cach==null)
					debit_cach=new DebitCredit(this);
				return (IDebitCredit)debit_cach.Update(GetProperty("Debit"));
			}
		}
		public IDebitCredit Credit
		{
			get
			{
				if(creadit_cach==null)
					creadit_cach=new DebitCredit(this);
				return (IDebitCredit)creadit_cach.Update(GetProperty("Credit"));
			}
		}
		public string Description
		{
			// Uses ToString instead of a cast, so a value of any type becomes text, while a null
			// result throws NullReferenceException.
			get {return GetProperty("Description").ToString();}
			set {SetProperty("Description",value);}
		}
		public bool SelectOpers(DateTime DateStart, DateTime DateEnd)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("SelectOpers",DateStart,DateEnd));
		}
		/// <summary>
		/// The args array itself becomes the argument list, so each element is a separate argument;
		/// the other params methods work the same way.
		/// </summary>
		public bool SelectOpersAndEntries(params object [] args)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("SelectOpersAndEntries",args));
		}
		public void UseSubconto(ISubcontoKind SubkontoKind, ISubconto Subconto)
		{
			// Only the Value of each wrapper is sent; a null kind or subconto throws before the
			// call.
			InvokeMethod("UseSubconto",SubkontoKind.Value,Subconto.Value);
		}
		public void UseCorSubconto(ISubcontoKind SubkontoKind, ISubconto Subconto)
		{
			InvokeMethod("UseCorSubconto",SubkontoKind.Value,Subconto.Value);
		}
		public bool SelectByValue(params object [] args)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("SelectByValue",args));
		}
		public bool GetOper()
		{
			return TypesUtils.DoubleToBool(InvokeMethod("GetOper"));
		}
		public bool FindOper(IDocument Document)
		{
			// Only Document.Value is passed, so a null document throws first.
			return TypesUtils.DoubleToBool(InvokeMethod("FindOper",Document.Value));
		}
		public bool SelectEntries()
		{
			return TypesUtils.DoubleToBool(InvokeMethod("SelectEntries"));
		}
		public bool GetEntry()
		{
			return TypesUtils.DoubleToBool(InvokeMethod("GetEntry"));
		}
		public bool EntrySelected()
		{
			return TypesUtils.DoubleToBool(InvokeMethod("EntrySelected"));
		}
		public int EntriesCount()
		{
			// Unboxes a double and truncates toward zero, so 3.0 gives 3; a boxed int or any other
			// type throws InvalidCastException.
			return (int)(double)InvokeMethod("EntriesCount");
		}
		public bool GetEntryByNumber(params object [] args)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("GetEntryByNumber",args));
		}
		public IOperation Entry(params object [] args)
		{
			// Returns this same instance, now on the requested entry, or null on failure. Any
			// later positioning call acts on the very object the caller already holds.
			return GetEntryByNumber(args) ? this : null;
		}
		public int EntryNumber()
		{
			return (int)(double)InvokeMethod("EntryNumber");
		}
		public IChartOfAccounts ChartOfAccounts()
		{
			// Builds a new ChartOfAccounts wrapper on every call rather than caching one.
			return (IChartOfAccounts)new ChartOfAccounts(this).Update(InvokeMethod("ChartOfAccounts"));
		}
		public int CorrespondenceNumber()
		{
			return (int)(double)InvokeMethod("CorrespondenceNumber");
		}
		public bool ComplexEntry()
		{
			return TypesUtils.DoubleToBool(InvokeMethod("ComplexEntry"));
		}
		public int DocLineNum()
		{
			return (int)(double)InvokeMethod("DocLineNum");
		}
		public string EntryPresentation(int Flag)
		{
			return (string)InvokeMethod("EntryPresentation",Flag);
		}
		public string SubcontoPresentation()
		{
			return (string)InvokeMethod("SubcontoPresentation");
		}
		public void SetType(params object [] args)
		{
			InvokeMethod("SetType",args);
		}
		public void New()
		{
            InvokeMethod("New");
		}
		public void WriteEntries()
		{
			InvokeMethod("WriteEntries");
		}
		public void Write()
		{
			InvokeMethod("Write");
		}
		public void Delete(int Flag)
		{
			InvokeMethod("Delete",Flag);
		}
		public bool DeleteMark()
		{
			return TypesUtils.DoubleToBool(InvokeMethod("DeleteMark"));
		}
		public void ClearDeleteMark()
		{
			InvokeMethod("ClearDeleteMark");
		}
		public string GetTime()
		{
			return (string)InvokeMethod("GetTime");
		}
		public void SetTime(params object[] args)
		{
			InvokeMethod("SetTime",args);
		}
		public IDocument GetDocument()
		{
			// Unlike the Document property, this builds a fresh Document wrapper on each call
			// instead of reusing doc_cashed.
			return (IDocument)new Document(this).Update(InvokeMethod("GetDocument"));
		}
		public bool EntriesOn(int Flag)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("EntriesOn",Flag));
		}
		public void NewEntry()
		{
			InvokeMethod("NewEntry");
		}
		public void NewCorrespondence()
		{
			InvokeMethod("NewCorrespondence");
		}
		public bool CheckEntry()
		{
			return TypesUtils.DoubleToBool(InvokeMethod("CheckEntry"));
		}
		public void DeleteEntry()
		{
			InvokeMethod("DeleteEntry");
		}
		public object GetAttrib(string Name)
		{
			return InvokeMethod("GetAttrib",Name);
		}
		public void SetAttrib(string Name, object Value)
		{
			InvokeMethod("SetAttrib",Name,Value);
		}
		#endregion
		

	}
}
