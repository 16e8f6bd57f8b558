using System;

namespace GALRIRIX.Interop.Application1C.Objects
{
	internal class Account : BaseObject, Interfaces.IAccount
	{
		#region Constructor
		public Account(object parent)
			: base(parent)
		{

		}
		#endregion Constructor

		#region Attributes
		/// <summary>
		/// Code and Description are cast straight to string, so any other value type from the
		/// object throws InvalidCastException.
		/// </summary>
		public string Code 
		{
			get { return (string)GetProperty("Code"); }
			set { SetProperty("Code", value); }
		}

		public string Description
		{
			get { return (string)GetProperty("Description"); }
			set { SetProperty("Description", value); }
		}

		/// <summary>
		/// Flags travel to and from the object as numbers. TypesUtils converts them in both
		/// directions.
		/// </summary>
		public bool IsCurrency
		{
			get { return TypesUtils.DoubleToBool(GetProperty("IsCurrency")); }
			set { SetProperty("IsCurrency", TypesUtils.BoolToDouble(value)); }
		}

		public bool IsAmount
		{
			get
			{
				return TypesUtils.DoubleToBool(GetProperty("IsAmount"));
			}
			set
			{
				SetProperty("IsAmount", TypesUtils.BoolToDouble(value));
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
				SetProperty("IsSingle", TypesUtils.BoolToDouble(value));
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
				SetProperty("IsActive", TypesUtils.BoolToDouble(value));
			}
		}
		#endregion

		public bool SelectAccounts()
		{
			return TypesUtils.DoubleToBool(InvokeMethod("SelectAccounts"));
		}

		public bool GetAccount(bool Flag)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("GetAccount", TypesUtils.BoolToDouble(Flag)));
		}

		/// <summary>
		/// Args are passed through unchanged, so their count and types must match what the object's
		/// Choose accepts.
		/// </summary>
		public bool Choose(params object [] Args)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("Choose", Args));
		}

		public bool FindByCode(string Code)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("FindByCode", Code));
		}

		/// <summary>
		/// Passes the argument's wrapped object (Value), not the wrapper itself. A null Account
		/// throws NullReferenceException here.
		/// </summary>
		public bool FindAccount(Interfaces.IAccount Account)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("FindAccount", Account.Value));
		}

		public bool DefinedInConfiguration()
		{
			return TypesUtils.DoubleToBool(InvokeMethod("DefinedInConfiguration"));
		}

		public string Kind()
		{
			return (string)InvokeMethod("Kind");
		}

		/// <summary>
		/// Возвращает представление вида счета
		/// </summary>
		/// <returns>Представление вида счета</returns>
		public string KindPresent()
		{
			return (string)InvokeMethod("KindPresent");
		}

		/// <summary>
		/// Возвращает план счетов, которому счет принадлежит
		/// </summary>
		/// <returns>План счетов. Если план счетов не определен, то возвращает Неопределено</returns>
		public Interfaces.IChartOfAccounts ChartOfAccounts()
		{
			// Each call creates a new child wrapper owned by this account, and it is disposed
			// together with it. Update takes the result's type, so a null result throws
			// NullReferenceException.
			return (Interfaces.IChartOfAccounts)new ChartOfAccounts(this).Update(InvokeMethod("ChartOfAccounts"));
		}

		/// <summary>
		/// Возвращает Истина, если счет является группой
		/// </summary>
		/// <returns>True - если счет является группой, иначе - False</returns>
		public bool IsGroup()
		{
			return TypesUtils.DoubleToBool(InvokeMethod("IsGroup"));
		}

		/// <summary>
		/// Возвращает уровень счета в плане счетов (0, если счет относится к первому уровню)
		/// </summary>
		/// <returns>Уровень счета в плане счетов</returns>
		public int Level ()
		{
			// Convert.ToInt32, as in SubcontoCount, accepts the double the object returns.
			return System.Convert.ToInt32(InvokeMethod("Level"));
		}

		/// <summary>
		/// В режиме следующий/предыдущий возвращает текущий счет
		/// </summary>
		/// <returns>Текущий счет</returns>
		public Interfaces.IAccount CurAccount()
		{
			// Each call creates a new child wrapper, as in ChartOfAccounts.
			return (Interfaces.IAccount)new Account(this).Update(InvokeMethod("CurAccount"));
		}

		/// <summary>
		/// Возвращает установленность пометки на удаление для текущей строки
		/// </summary>
		/// <returns>True - строка помечена на удаление</returns>
		public bool DeleteMark()
		{
			return TypesUtils.DoubleToBool(InvokeMethod("DeleteMark"));
		}

		public int SelectGroup(bool Flag)
		{
			return System.Convert.ToInt32(InvokeMethod("SelectGroup", TypesUtils.BoolToDouble(Flag)));
		}

		public bool BelongsToGroup(Interfaces.IAccount Account)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("BelongsToGroup", Account.Value));
		}

		/// <summary>
		/// Возвращает количество субконто у счета
		/// </summary>
		/// <returns>Количество субконто</returns>
		public int SubcontoCount()
		{
			return System.Convert.ToInt32(InvokeMethod("SubcontoCount"));
		}

		/// <summary>
		/// Возвращает вид субконто, указанный своим номером
		/// </summary>
		/// <param name="Args">Порядковый номер вида субконто, начиная с единицы</param>
		/// <returns>Вид субконто</returns>
		public Interfaces.ISubcontoKind SubcontoKind(params object [] Args)
		{
			// Args are passed through unchanged to the object.
			return (Interfaces.ISubcontoKind)new SubcontoKind(this).Update(InvokeMethod("SubcontoKind", Args));
		}

		/// <summary>
		/// Устанавливает только обороты на субсчете
		/// </summary>
		/// <param name="NoSubconto">Номер субконто</param>
		/// <param name="TurnoversOnly">Новое значение флага "Только обороты"</param>
		/// <returns>Предыдущее значение флага "Только обороты"</returns>
		public bool TurnoversOnly (int NoSubconto, bool TurnoversOnly)
		{
			// The flag is sent as a number, and the returned number is read back as the previous
			// flag.
			return TypesUtils.DoubleToBool(InvokeMethod("TurnoversOnly", NoSubconto, TypesUtils.BoolToDouble(TurnoversOnly)));
		}

		/// <summary>
		/// Устанавливает ведение количественного учета на субсчете
		/// </summary>
		/// <param name="NoSubconto">Номер субконто</param>
		/// <param name="AccountingBySum">Новое значение флага "Суммовой учет"</param>
		/// <returns>Предыдущее значение флага "Суммовой учет"</returns>
		public bool AccountingBySum (int NoSubconto, bool AccountingBySum)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("AccountingBySum", NoSubconto, TypesUtils.BoolToDouble(AccountingBySum)));
		}

		/// <summary>
		/// Устанавливает ведение валютного учета на субсчете
		/// </summary>
		/// <param name="NoSubconto">Номер субконто</param>
		/// <param name="AccountingBySum">Новое значение флага "Валютный учет"</param>
		/// <returns>Предыдущее значение флага "Валютный учет"</returns>
		public bool AccountingByCurrencySum (int NoSubconto, bool AccountingBySum)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("AccountingByCurrencySum", NoSubconto, TypesUtils.BoolToDouble(AccountingBySum)));
		}

		/// <summary>
		/// Устанавливает ведение количественного учета на субсчете
		/// </summary>
		/// <param name="NoSubconto">Номер субконто</param>
		/// <param name="AccountingByAmount">Новое значение флага "Ведение количества"</param>
		/// <returns>Предыдущее значение флага "Ведение количества"</returns>
		public bool AccountingByAmount (int NoSubconto, bool AccountingByAmount)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("AccountingByAmount", NoSubconto, TypesUtils.BoolToDouble(AccountingByAmount)));
		}

		/// <summary>
		/// Устанавливает параметр для использования данных в заданном интервале времени
		/// </summary>
		/// <param name="Date">Новое значение даты</param>
		/// <returns>Предыдущее значение даты</returns>
		public DateTime UseDate (DateTime Date)
		{
			// The result must be a boxed DateTime, or the cast throws.
			return (System.DateTime)InvokeMethod("UseDate", Date);
		}

		/// <summary>
		/// Устанавливает параметр для использования данных из заданного плана счетов
		/// </summary>
		/// <param name="ChartOfAccounts">Новое значение плана счетов</param>
		/// <returns>Предыдущий параметр плана счетов</returns>
		public Interfaces.IChartOfAccounts UseChartOfAccounts (Interfaces.IChartOfAccounts ChartOfAccounts)
		{
			// Passes the wrapped value of ChartOfAccounts, and wraps the previous value in a new
			// child.
			return (Interfaces.IChartOfAccounts)new ChartOfAccounts(this).Update(InvokeMethod("UseChartOfAccounts", ChartOfAccounts.Value));
		}

		/// <summary>
		/// Возвращает счет - родитель для текущего
		/// </summary>
		/// <param name="Level">Уровень, на который необходимо вести наверх или вниз</param>
		/// <returns>Родительский счет. Если указанный уровень равен нулю, вернет текущий счет. Если найденный родительский счет является корнем, вернет Неопределено</returns>
		public Interfaces.IAccount Parent (int Level)
		{
			// Each call creates a new child wrapper. A null result from the object (Undefined)
			// returns null.
			object result = InvokeMethod("Parent", Level);
			if (result == null)
				return null;
			return (Interfaces.IAccount)new Account(this).Update(result);
		}

		/// <summary>
		/// Устанавливает параметр для использования данного счета - родителя для поиска счета или для вставки нового
		/// </summary>
		/// <param name="Parent">Родительский счет</param>
		/// <param name="Flag">Вид дополнительных значений счета: True - СчетУчета, False - ПланСчетовСсылка</param>
		/// <returns>Предыдущее значение параметра Счет</returns>
		public Interfaces.IAccount UseParent (Interfaces.IAccount Parent, bool Flag)
		{
			// Sends the parent's wrapped value and the flag as a number.
			return (Interfaces.IAccount)new Account(this).Update(InvokeMethod("UseParent", Parent.Value, TypesUtils.BoolToDouble(Flag)));
		}

		/// <summary>
		/// Возвращает код субсчета в коде родительского счета
		/// </summary>
		/// <returns>Код субсчета в коде родительского счета</returns>
		public string SubAccountCode()
		{
			return (string)InvokeMethod("SubAccountCode");
		}

		public bool Locking(bool Lock)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("Locking", TypesUtils.BoolToDouble(Lock)));
		}

		#region Object's methods
		/// <summary>
		/// Results are discarded. Errors raised by the object reach the caller as
		/// TargetInvocationException from InvokeMember.
		/// </summary>
		public void New(bool SubAccount)
		{
			InvokeMethod("New", TypesUtils.BoolToDouble(SubAccount));
		}

		public void SetType(params object [] Args)
		{
			InvokeMethod("SetType", Args);
		}

		public void Write()
		{
			InvokeMethod("Write");
		}

		public void Delete(bool Mark)
		{
			InvokeMethod("Delete", TypesUtils.BoolToDouble(Mark));
		}

		public void ClearDeleteMark()
		{
			InvokeMethod("ClearDeleteMark");
		}
		#endregion Object's methods
	}
}
