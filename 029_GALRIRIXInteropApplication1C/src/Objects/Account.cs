/*
 * Wraps a late-bound account object so callers get typed access: each property and method forwards
 * by name through BaseObject's GetProperty, SetProperty or InvokeMethod, which throw
 * NullReferenceException until Update has supplied a value. Flags cross the boundary as numbers
 * through TypesUtils. Methods returning objects wrap the result in a new Account, ChartOfAccounts
 * or SubcontoKind built with this account as parent, so each result is registered as a child and
 * disposed along with it.
 */
using System;

using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.Interop.Application1C.Objects {
	class Account :BaseObject,IAccount{
		/// <summary>
		/// Passing a parent registers this account in that parent's child list; a null parent
		/// leaves it standalone.
		/// </summary>
		public Account(object parent):base(parent) {}

		public string Code
		{
			get
			{
				return (string)GetProperty("Code");
			}
			set
			{
				SetProperty("Code",value);
			}
		}
		public string Description
		{
			get
			{
				return (string)GetProperty("Description");
			}
			set
			{
				SetProperty("Description",value);
			}
		}
		/// <summary>
		/// The stored value is numeric; TypesUtils converts it in both directions, so the setter
		/// writes a number, not a bool.
		/// </summary>
		public bool IsCurrency
		{
			get
			{
				return TypesUtils.DoubleToBool(GetProperty("IsCurrency"));
			}
			set
			{
				SetProperty("IsCurrency",TypesUtils.BoolToDouble(value));
			}
		}
		public bool IsAmount
		{
			get
			{
				return TypesUtils.DoubleToBool(GetProperty("IsAmount"));
			}
			set
			{
				SetProperty("IsAmount",TypesUtils.BoolToDouble(value));
			}
		}
		public bool IsSingle
		{
			get
			{
				return TypesUtils.DoubleToBool(GetProperty("IsSingle"));
			}
			set
			{
				SetProperty("IsSingle",TypesUtils.BoolToDouble(value));
			}
		}
		public bool IsActive
		{
			get
			{
				return TypesUtils.DoubleToBool(GetProperty("IsActive"));
			}
			set
			{
				SetProperty("IsActive",TypesUtils.BoolToDouble(value));
			}
		}

		public bool SelectAccounts() 
		{
			return TypesUtils.DoubleToBool(InvokeMethod("SelectAccounts"));
		}

		public bool GetAccount(bool Flag) 
		{
			return TypesUtils.DoubleToBool(InvokeMethod("GetAccount",TypesUtils.BoolToDouble(Flag)));
		}

		/// <summary>
		/// Args go through unchanged as the positional argument list of the late-bound call.
		/// </summary>
		public bool Choose(params object[] Args) {
			return TypesUtils.DoubleToBool(InvokeMethod("Choose",Args));
		}
        
		public bool FindByCode(string Code) {
			return TypesUtils.DoubleToBool(InvokeMethod("FindByCode",Code));
		}

		public bool FindAccount(IAccount Account) {
			// Another wrapper is matched by passing its underlying Value, so a null Account throws
			// NullReferenceException before any call is made.
			return TypesUtils.DoubleToBool(InvokeMethod("FindAccount",((IBaseObject)Account).Value));
		}

		public bool DefinedInConfiguration() {
			return TypesUtils.DoubleToBool(InvokeMethod("DefinedInConfiguration"));
		}
        
		public string Kind() {
			return (string)InvokeMethod("Kind");
		}

		public string KindPresent() {
			return (string)InvokeMethod("KindPresent");
		}

		public IChartOfAccounts ChartOfAccounts() {
			// Each call builds a fresh ChartOfAccounts child; results accumulate in this account's
			// child list until it or the child is disposed.
			return (IChartOfAccounts)new ChartOfAccounts(this).Update(InvokeMethod("ChartOfAccounts"));
		}

		public bool IsGroup() {
			return TypesUtils.DoubleToBool(InvokeMethod("IsGroup"));
		}

		public int Level() {
			// Convert.ToInt32 accepts any numeric type the call returns.
			return Convert.ToInt32(InvokeMethod("Level"));
		}

		public IAccount CurAccount() {
			return (IAccount)new Account(this).Update(InvokeMethod("CurAccount"));
		}

		public bool DeleteMark() {
			return TypesUtils.DoubleToBool(InvokeMethod("DeleteMark"));
		}

		/// <summary>
		/// Convert.ToInt32 rounds a double half to even, so 2.5 becomes 2 and 3.5 becomes 4.
		/// </summary>
		public int SelectGroup(bool Flag) {
			return Convert.ToInt32(InvokeMethod("SelectGroup",TypesUtils.BoolToDouble(Flag)));
		}

		public bool BelongsToGroup(IAccount Account) {
			return TypesUtils.DoubleToBool(InvokeMethod("BelongsToGroup",((IBaseObject)Account).Value));
		}

		public int SubcontoCount() {
			return Convert.ToInt32(InvokeMethod("SubcontoCount"));
		}
        
		public ISubcontoKind SubcontoKind(params object[] Args) {
			return (ISubcontoKind)new SubcontoKind(this).Update(InvokeMethod("SubcontoKind",Args));
		}

		public bool TurnoversOnly(int NoSubconto,bool TurnoversOnly) {
			return TypesUtils.DoubleToBool(InvokeMethod("TurnoversOnly",NoSubconto,TypesUtils.BoolToDouble(TurnoversOnly)));
		}

		public bool AccountingBySum(int NoSubconto,bool AccountingBySum) {
			return TypesUtils.DoubleToBool(InvokeMethod("AccountingBySum",NoSubconto,TypesUtils.BoolToDouble(AccountingBySum)));
		}

		public bool AccountingByCurrencySum(int NoSubconto,bool AccountingBySum) {
			return TypesUtils.DoubleToBool(InvokeMethod("AccountingByCurrencySum",NoSubconto,TypesUtils.BoolToDouble(AccountingBySum)));
		}

		public bool AccountingByAmount(int NoSubconto,bool AccountingByAmount) {
			return TypesUtils.DoubleToBool(InvokeMethod("AccountingByAmount",NoSubconto,TypesUtils.BoolToDouble(AccountingByAmount)));
		}

		/// <summary>
		/// The result is unboxed straight to DateTime, so any other returned type throws
		/// InvalidCastException.
		/// </summary>
		public DateTime UseDate(DateTime Date) {
			return (DateTime)InvokeMethod("UseDate",Date);
		}

		public IChartOfAccounts UseChartOfAccounts(IChartOfAccounts ChartOfAccounts) {
			return (IChartOfAccounts)new ChartOfAccounts(this).Update(InvokeMethod("UseChartOfAccounts",((IBaseObject)ChartOfAccounts).Value));
		}

		public IAccount Parent(int Level) {
			object result = InvokeMethod("Parent",Level);
			// Update calls GetType on its argument, so a null result is returned as null here
			// rather than wrapped.
			if (result == null)
				return null;
			return (IAccount)new Account(this).Update(result);
		}

		public IAccount UseParent(IAccount Parent, bool Flag) {
			// Both arguments are converted before the call: the parent wrapper to its Value, the
			// flag to a number.
			return (IAccount)new Account(this).Update(InvokeMethod("UseParent",((IBaseObject)Parent).Value,TypesUtils.BoolToDouble(Flag)));
		}

		public string SubAccountCode() {
			return (string)InvokeMethod("SubAccountCode");
		}

		public bool Locking(bool Lock) {
			return TypesUtils.DoubleToBool(InvokeMethod("Locking",TypesUtils.BoolToDouble(Lock)));
		}

		public void New(bool SubAccount) {
			InvokeMethod("New",TypesUtils.BoolToDouble(SubAccount));
		}

		public void SetType(params object[] Args) {
			InvokeMethod("SetType",Args);
		}
        
		public void Write() {
			InvokeMethod("Write");
		}
        
		public void Delete(bool Mark) {
			InvokeMethod("Delete",TypesUtils.BoolToDouble(Mark));
		}
        
		public void ClearDeleteMark() {
			InvokeMethod("ClearDeleteMark");
		}
	}
}
