/*
 * Typed wrapper over a 1C bookkeeping-totals COM object. Each member forwards to InvokeMethod or
 * GetProperty by name. Numeric results are cast to double, and flags pass through
 * TypesUtils.DoubleToBool and BoolToDouble. Wrapper arguments are unwrapped to their raw COM
 * value. Returned COM objects are wrapped in child wrappers registered to this object, so
 * disposing this object disposes those children too. Any required order of calls is enforced by
 * the COM object, not here.
 */
using System;

namespace GALRIRIX.Interop.Application1C.Objects
{
	public class BookkeepingTotals : BaseObject, Interfaces.IBookkeepingTotals
	{

		/// <summary>
		/// One cached Account child, re-pointed on every read of the Account property. Every
		/// IAccount that an earlier read returned is this same instance, so it reflects the latest
		/// value.
		/// </summary>
		private Account acc_cash = null;

		#region Constructor
		public BookkeepingTotals(object parent)
			: base(parent)
		{

		}
		#endregion Constructor

		#region Attributes
		public Interfaces.IAccount Account
		{
			get 
			{ 
				if (acc_cash == null) 
					acc_cash = new Account(this); 
				return (Interfaces.IAccount)acc_cash.Update(GetProperty("Account")); 
			}
		}
		#endregion Attributes

		#region Methods
		public void PeriodD(DateTime start, DateTime end)
		{
			InvokeMethod("PeriodD", start, end);
		}
		/// <summary>
		/// Задает подсчет сумм субконто заданного вида
		/// </summary>
		/// <param name="subcontoKind">Вид субконто</param>
		public void UseSubconto (Interfaces.ISubcontoKind subcontoKind)
		{
			// Any ISubcontoKind not derived from BaseObject throws InvalidCastException here; only
			// its raw COM value is passed on.
			InvokeMethod("UseSubconto", ((BaseObject)subcontoKind).Value);
		}

		/// <summary>
		/// Осуществляет установку вида субконто с заданным идентификатором
		/// </summary>
		/// <param name="IdentifierSubcontoKind">Идентификатор вида субконто</param>
		public void UseSubconto (string IdentifierSubcontoKind)
		{
			InvokeMethod("UseSubconto", IdentifierSubcontoKind);
		}

		/// <summary>
		/// Выполняет фильтрацию бухгалтерских оборотов по выбранному значению аналитики
		/// </summary>
		/// <param name="SubcontoKind">Идентификатор вида аналитики</param>
		/// <param name="Subconto">Значение аналитики, по которому выполняется фильтрация</param>
		/// <param name="FilterType">Тип данных аналитики (требуется для фильтрации, если задана ссылка на получателя фильтра в качестве аналитики)</param>
		/// <param name="ShowGroupItogi">Выводить итоги по группам</param>
		public void UseSubconto (string SubcontoKind, string Subconto, int FilterType, bool ShowGroupItogi)
		{
			// Only the bool is converted; the strings and FilterType are passed as they are.
			InvokeMethod("UseSubconto", SubcontoKind, Subconto, FilterType, TypesUtils.BoolToDouble(ShowGroupItogi));
		}

		public double Calculate()
		{
			// The unboxing cast needs a boxed double. An integer result throws
			// InvalidCastException, and a null result throws NullReferenceException.
			return (double)InvokeMethod("Calculate");
		}

		public double DoQuery()
		{
			return (double)InvokeMethod("DoQuery");
		}

		public double DoQuery(DateTime start, DateTime end)
		{
			return (double)InvokeMethod("DoQuery", start, end);
		}

		public bool DoQuery(DateTime start, DateTime end, string CodeAccount)
		{
			// Same COM method as the other DoQuery overloads, but this one maps the result to
			// bool.
			return TypesUtils.DoubleToBool(InvokeMethod("DoQuery", start, end, CodeAccount));
		}

		#region Subconto
		public void SelectSubconto()
		{
			InvokeMethod("SelectSubconto");
		}

		public void SelectSubconto (int index, string identifier)
		{
			// Pads the call with int zeros, putting identifier in the sixth position.
			InvokeMethod("SelectSubconto", index, 0, 0, 0, 0, identifier, 0);
		}

		public void SelectSubconto (object o, string identifier)
		{
			// Same layout as the int overload, but the padding zeros are doubles.
			InvokeMethod("SelectSubconto", o, 0d, 0d, 0d, 0d, identifier, 0d);
		}

		public bool GetSubconto()
		{
			return TypesUtils.DoubleToBool(InvokeMethod("GetSubconto"));
		}

		public bool GetSubconto(int index)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("GetSubconto", index));
		}

		public bool GetSubconto(int index, Interfaces.IReference SubcontoValue)
		{
			// Passes index, a zero, then the reference's raw COM value; the reference must derive
			// from BaseObject.
			return TypesUtils.DoubleToBool(InvokeMethod("GetSubconto", index, 0, ((BaseObject)SubcontoValue).Value));
		}
		#endregion Subconto

		public double IDB (string account)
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
			// The explicit double cast means a non-double result throws here, before DoubleToBool
			// is reached.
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

		public Interfaces.ISubconto Subconto()
		{
			// Each call creates a new child wrapper. It lives until this object is disposed or
			// DisposeObject removes it.
			return (Interfaces.ISubconto)new Subconto(this).Update(InvokeMethod("Subconto"));
		}

		public void IncludeSubAccounts(int flag)
		{
			InvokeMethod("IncludeSubAccounts", flag);
		}

		public string SubcontoPresentation()
		{
			return (string)InvokeMethod("SubcontoPresentation");
		}

		public string SubcontoPresentation(int Id)
		{
			return (string)InvokeMethod("SubcontoPresentation", Id);
		}

		public bool SelectCurrencies()
		{
			return TypesUtils.DoubleToBool(InvokeMethod("SelectCurrencies"));
		}

		public bool GetCurrency ()
		{
			return TypesUtils.DoubleToBool(InvokeMethod("GetCurrency"));
		}

		public Object Currency
		{
			// Returns the raw COM value without wrapping it.
			get{ return GetProperty("Currency");}
		}
		#endregion Methods
	}
}
