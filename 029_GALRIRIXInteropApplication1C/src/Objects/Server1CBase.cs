/*
 * Base wrapper around a 1C:Enterprise COM automation object held in m_Value, which the public
 * constructor creates from a ProgID. Subclasses override Initialize(bool, bool, string),
 * CreateObject, CreateReference(string), CreateMetadata and EvalExpr, whose base versions return
 * false or null. The Create methods get a host object from CreateObject, pass it to Update on a
 * new typed wrapper, then cast with as, so a result lacking the interface yields null. Initialize
 * must succeed before the factories are of use.
 */
using System;

namespace GALRIRIX.Interop.Application1C.Objects
{
	/// <summary>
	/// Общие операции для Предприятия 1С
	/// </summary>
	public class Server1CBase : BaseObject, Interfaces.IServer1C, System.IDisposable
	{
		/// <summary>
		/// Ignores parent, passes null to the base and creates no COM object.
		/// </summary>
		protected Server1CBase(object parent):base(null)
		{}

		public Server1CBase(string type1C) : base(null)
		{
			// Any exception from CreateObject is swallowed, so the null check below reports every
			// failure with the same ApplicationException.
			try { m_Value = Microsoft.VisualBasic.Interaction.CreateObject(type1C); } catch { }
			if (m_Value == null)
			{
				throw new System.ApplicationException("Не удалось создать объект 1C.Предприятие.\r\nПроверьте, что программа 1С.Предприятие корректно установлена на данной машине.");
			}
			// The runtime type is kept for later reflection calls such as Server1C_8.CreateObject.
			m_Type = m_Value.GetType();
			m_Log.Info("Create COM App1c");
		}

		/// <summary>
		/// Read from the host on every access; Server1C passes it as the first argument of the
		/// host's Initialize.
		/// </summary>
		protected object RMTrade
		{
			get{ return GetProperty("RMTrade"); }
		}

		/// <summary>
		/// Cache for the SubcontoKinds wrapper: it is created on first read and reused, and each
		/// read passes the current host property to Update.
		/// </summary>
		private SubcontoKinds sk_cash=null;
		public Interfaces.ISubcontoKinds SubcontoKinds
		{
			get
			{
				if(sk_cash==null)
				{
					sk_cash = new Objects.SubcontoKinds(this);
				}
				return sk_cash.Update(GetProperty("SubcontoKinds")) as Interfaces.ISubcontoKinds;
			}
		}

		///<summary>
		///Создает новое перечисление на основе существующих данных.
		///Передавать имя существующего перечиления
		///</summary>
		///<param name="name">Имя существующего перечиления</param>
		///
		public Interfaces.IEnum Enum (string name)
		{
			return(new Objects.Enum(this).Update(InvokeMethod("Enum",name)) as Interfaces.IEnum);
		}

		///<summary>
		///Инициализирует Сервер 1С.Предпрития. После этого вызова объект готов для работы.
		///</summary>
		///<param name="ShowSplash">Показывать заставку?</param>
		///
		public virtual bool Initialize(bool ShowSplash)
		{
			// Same as Initialize(ShowSplash, true, null): Monopoly on and no connection string.
			return Initialize(ShowSplash, true, null);
		}

		public bool Initialize(bool ShowSplash, bool Monopoly)
		{
			return Initialize(ShowSplash, Monopoly, null);
		}

		public bool Initialize(string ConnectionString)
		{
			// Runs as Initialize(false, true, ConnectionString), so the splash is hidden and
			// Monopoly is on.
			return Initialize(false, true, ConnectionString);
		}
		/// <summary>
		/// Инициализирует Сервер 1С.Предпрития. После этого вызова объект готов для работы.
		/// </summary>
		/// <param name="ShowSplash">Показывать заставку?</param>
		/// <param name="Monopoly">Монопольный доступ к базе запуска?</param>
		/// <param name="ConnectionString">Строка соединения?</param>
		/// <returns></returns>
		public virtual bool Initialize(bool ShowSplash, bool Monopoly, string ConnectionString)
		{
			// The base version connects nothing and reports failure; Server1C and Server1C_8
			// override it.
			return false;
		}

		internal virtual object CreateObject(string key)
		{
			// The base version has no host to ask, so factories such as CreateAccount pass null to
			// Update unless a subclass overrides this.
			return null;
		}

		public Interfaces.IAccount CreateAccount()
		{
			return new Objects.Account(this).Update(CreateObject("Account")) as Interfaces.IAccount;			
		}

		public Interfaces.IBookkeepingTotals CreateBookkeepingTotals()
		{
			return new Objects.BookkeepingTotals(this).Update(CreateObject("BookkeepingTotals")) as Interfaces.IBookkeepingTotals;			
		}

		public Interfaces.ICalcJournal CreateCalcJournal()
		{
			throw new NotImplementedException();
		}

		public Interfaces.ICalculationGroup CreateCalculationGroup()
		{
			throw new NotImplementedException();
		}

		public Interfaces.ICalculationKind CreateCalculationKind()
		{
			throw new NotImplementedException();
		}

		public Interfaces.ICalendar CreateCalendar()
		{
			throw new NotImplementedException();
		}

		public Interfaces.IChartOfAccounts CreateChartOfAccounts()
		{
			throw new NotImplementedException();
		}

		public Interfaces.IConst CreateConst()
		{
			throw new NotImplementedException();
		}

		public Interfaces.IDocument CreateDocument()
		{
			throw new NotImplementedException();
		}

		public Interfaces.IEnum CreateEnum()
		{
			throw new NotImplementedException();
		}

		public Interfaces.IEnum CreateEnum(string name)
		{
			// The name goes straight to CreateObject as the host object key.
			return new Objects.Enum(this).Update(CreateObject(name)) as Interfaces.IEnum;			
		}

		public Interfaces.IOperation CreateOperation()
		{
			return new Objects.Operation(this).Update(CreateObject("Operation")) as Interfaces.IOperation;			
		}

		public Interfaces.IPeriodic CreatePeriodic()
		{
			throw new NotImplementedException();
		}

		public Interfaces.IPicture CreatePicture()
		{
			throw new NotImplementedException();
		}

		public Interfaces.IQuery CreateQuery()
		{
			throw new NotImplementedException();
		}

		public Interfaces.IReference CreateReference()
		{
			return new Objects.Reference(this).Update(CreateObject("Reference")) as Interfaces.IReference;			
		}

		public virtual Interfaces.IReference CreateReference(string name)
		{
			// Returns null here; Server1C and Server1C_8 create the reference.
			return null;
		}

		public Interfaces.IRegister CreateRegister()
		{
			throw new NotImplementedException();
		}

		public Interfaces.ISubcontoKind CreateSubcontoKind()
		{
			throw new NotImplementedException();
		}

		public Interfaces.ISubcontoKinds CreateSubcontoKinds()
		{
			return new Objects.SubcontoKinds(this).Update(CreateObject("SubcontoKinds")) as Interfaces.ISubcontoKinds;			
		}

		public Interfaces.ITable CreateTable()
		{
			throw new NotImplementedException();
		}

		public Interfaces.IText CreateText()
		{
			throw new NotImplementedException();
		}

		public Interfaces.IValueList CreateValueList()
		{
			throw new NotImplementedException();
		}

		public Interfaces.IValueTable CreateValueTable()
		{
			throw new NotImplementedException();
		}

		public bool ExecuteBatch(string programm)
		{
			// The host result is unboxed to bool, so it must come back as a boxed bool.
			return (bool) InvokeMethod("ExecuteBatch", programm);			
		}

		public System.DateTime MinDate()
		{
			// Calls the host's EvalExpr method directly, not the virtual EvalExpr. The result is
			// unboxed, so a non-DateTime value throws InvalidCastException.
			return (System.DateTime) InvokeMethod("EvalExpr", "Date(0)");			
		}

		public System.DateTime EndOfCalculatedPeriodBT()
		{
			return (System.DateTime) InvokeMethod("EvalExpr", "EndOfCalculatedPeriodBT()");			
		}

		public object GetEmptyValue()
		{
			return InvokeMethod("GetEmptyValue");
		}

		public object GetEmptyValue(object Obj)
		{
			return InvokeMethod("GetEmptyValue", Obj);			
		}

		public object GetEmptyValue(string IdentifierObj)
		{
			return InvokeMethod("GetEmptyValue", IdentifierObj);			
		}
		#region IDisposable Members

		public override void Dispose()
		{
			base.Dispose();
			m_Log.Info("Dispose Server 1C");
		}

		#endregion

		public virtual Interfaces.IMetadata CreateMetadata()
		{
			// Returns null here; Server1C and Server1C_8 override it.
			return null;
		}
		public virtual object EvalExpr(string programm)
		{
			// Returns null here; Server1C sends the string to the host's EvalExpr.
			return null;
		}
	}
}
