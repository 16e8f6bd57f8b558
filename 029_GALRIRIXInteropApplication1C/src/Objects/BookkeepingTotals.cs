/*
 * Wraps a late-bound bookkeeping-totals object and forwards period, filter, query and balance
 * calls to it by name through BaseObject. Most numeric results are unboxed directly to double, so
 * a call that returns a different boxed type throws InvalidCastException; flag results and
 * arguments pass through TypesUtils instead. The Account property reuses one cached child, while
 * Subconto creates a new child on every call.
 */
using System;

using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.Interop.Application1C.Objects {
	public class BookkeepingTotals :BaseObject,IBookkeepingTotals {
		public BookkeepingTotals(object parent):base(parent) {}

		#region private vars
		/// <summary>
		/// Created on first read of Account and kept as a child of this object for its lifetime.
		/// </summary>
		private Account acc_cash = null;
		#endregion

		#region properties
		public IAccount Account {
			get {
				if(acc_cash == null)
					acc_cash = new Account(this);
				// Update re-points the same cached wrapper on each read, so an IAccount obtained
				// earlier reflects the latest read, not the value at the time it was fetched.
				return (IAccount)acc_cash.Update(GetProperty("Account"));
			}
		}
		#endregion

		#region Methods
		public void PeriodD(DateTime start, DateTime end) 
		{
			InvokeMethod("PeriodD", start, end);
		}

		public void UseSubconto(ISubcontoKind subcontoKind) 
		{
			// The cast requires a BaseObject-derived implementation; any other ISubcontoKind
			// throws InvalidCastException.
			InvokeMethod("UseSubconto", ((BaseObject)subcontoKind).Value);
		}

		public void UseSubconto(string IdentifierSubcontoKind) 
		{
			InvokeMethod("UseSubconto", IdentifierSubcontoKind);
		}

		public void UseSubconto(string SubcontoKind, string Subconto, int FilterType, bool ShowGroupItogi) 
		{
			InvokeMethod("UseSubconto", SubcontoKind, Subconto, FilterType, TypesUtils.BoolToDouble(ShowGroupItogi));
		}

		public double Calculate() 
		{
			return (double)InvokeMethod("Calculate");
		}

		public double DoQuery() {
			return (double)InvokeMethod("DoQuery");
		}

		public double DoQuery(DateTime start, DateTime end) {
			return (double)InvokeMethod("DoQuery", start, end);
		}

		public bool DoQuery(DateTime start, DateTime end, string CodeAccount) {
			return TypesUtils.DoubleToBool(InvokeMethod("DoQuery", start, end, CodeAccount));
		}

		public void SelectSubconto() 
		{
			InvokeMethod("SelectSubconto");
		}

		public void SelectSubconto(int index, string identifier) 
		{
			// The slots between index and identifier, and the one after it, are filled with int
			// zeros; the next overload sends the same layout as doubles.
			InvokeMethod("SelectSubconto", index, 0, 0, 0, 0, identifier,0);
		}

		public void SelectSubconto(object o, string identifier) 
		{
			InvokeMethod("SelectSubconto", o, 0.0, 0.0, 0.0, 0.0, identifier, 0.0);
		}

		public bool GetSubconto() {
			return TypesUtils.DoubleToBool(InvokeMethod("GetSubconto"));
		}

		public bool GetSubconto(int index) {
			return TypesUtils.DoubleToBool(InvokeMethod("GetSubconto", index));
		}

		public bool GetSubconto(int index, IReference SubcontoValue) {
			// A zero fills the second position, and the reference is unwrapped to its Value via a
			// BaseObject cast.
			return TypesUtils.DoubleToBool(InvokeMethod("GetSubconto", index, 0, ((BaseObject)SubcontoValue).Value));
		}

		public double IDB(string account) 
		{
			return (double)InvokeMethod("IDB", account);
		}

		public double ICB(string account) 
		{
			return (double)InvokeMethod("ICB", account);
		}

		public double FDB(string account) 
		{
			return (double)InvokeMethod("FDB", account);
		}

		public double FDB(int TypeSymm) 
		{
			return (double)InvokeMethod("FDB", TypeSymm);
		}

		public double FDB(string account, string TypeSymm) 
		{
			return (double)InvokeMethod("FDB", account, TypeSymm);
		}

		public double FCB(string account) 
		{
			return (double)InvokeMethod("FCB", account);
		}

		public double IDB() 
		{
			return (double)InvokeMethod("IDB");
		}

		public double ICB() 
		{
			return (double)InvokeMethod("ICB");
		}

		public double FDB() 
		{
			return (double)InvokeMethod("FDB");
		}

		public double FCB() 
		{
			return (double)InvokeMethod("FCB");
		}

		public double SelectAccounts() 
		{
			return (double)InvokeMethod("SelectAccounts");
		}

		public bool GetAccount() 
		{
			// The explicit double unbox means a non-double result throws here, before TypesUtils
			// sees it.
			return TypesUtils.DoubleToBool((double)InvokeMethod("GetAccount"));
		}

		public double GetAccount(string account) 
		{
			return (double)InvokeMethod("GetAccount", account);
		}

		public bool GetAccount(int id, string account) 
		{
			return TypesUtils.DoubleToBool(InvokeMethod("GetAccount", id, account));
		}

		public ISubconto Subconto() {
			// Each call adds a new Subconto child that stays registered until this object is
			// disposed.
			return (ISubconto)new Subconto(this).Update(InvokeMethod("Subconto"));
		}

		public void IncludeSubAccounts(int flag) {
			InvokeMethod("IncludeSubAccounts", flag);
		}

		public string SubcontoPresentation() {
			return (string) InvokeMethod("SubcontoPresentation");
		}
 
		public string SubcontoPresentation(int Id) {
			return (string) InvokeMethod("SubcontoPresentation", Id);
		}

		public bool SelectCurrencies() {
			return TypesUtils.DoubleToBool(InvokeMethod("SelectCurrencies"));
		}

		public bool GetCurrency() {
			return TypesUtils.DoubleToBool(InvokeMethod("GetCurrency"));
		}

		public object Currency {
			get {
				return GetProperty("Currency");
			}
		}
		#endregion
	}
}
