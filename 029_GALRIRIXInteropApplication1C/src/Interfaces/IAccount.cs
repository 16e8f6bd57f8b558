/*
 * Contract for a chart-of-accounts entry wrapper. It covers lookup and selection methods,
 * per-subconto accounting flags, and calls that create, write and delete entries. Code,
 * Description and the Is* flags are read and written as properties. Through IBaseObject it is also
 * IDisposable and exposes the wrapped Type and Value. Server1CBase.CreateAccount returns one built
 * on the host's Account object.
 */
using System;

namespace GALRIRIX.Interop.Application1C.Interfaces
{
	/// <summary>
	/// Summary description for IAccount.
	/// </summary>
	public interface IAccount : IBaseObject
	{
		// methods 
		bool		SelectAccounts();
		bool		GetAccount(bool Flag);
		/// <summary>
		/// Choose and SubcontoKind take params arrays, so the compiler checks neither the count nor
		/// the types of their arguments.
		/// </summary>
		bool		Choose(params object[] Args);
		bool		FindByCode(string Code);
		bool		FindAccount(IAccount Account);
		bool		DefinedInConfiguration();
		string		Kind();
		string		KindPresent();
		IChartOfAccounts ChartOfAccounts();
		bool		IsGroup();
		int			Level();
		IAccount	CurAccount();
		bool		DeleteMark();

		int			SelectGroup(bool Flag);
		bool		BelongsToGroup(IAccount Account);
		int			SubcontoCount();
		ISubcontoKind SubcontoKind(params object[] Args);

		bool		TurnoversOnly(int NoSubconto, bool TurnoversOnly);
		bool		AccountingBySum(int NoSubconto, bool AccountingBySum);
		bool		AccountingByCurrencySum(int NoSubconto, bool AccountingBySum);
		bool		AccountingByAmount(int NoSubconto, bool AccountingByAmount);
		DateTime	UseDate(DateTime Date);
		IChartOfAccounts	UseChartOfAccounts(IChartOfAccounts ChartOfAccounts);
		IAccount	Parent(int Level);
		IAccount	UseParent(IAccount Parent, bool Flag);
		string		SubAccountCode();
		bool		Locking(bool Lock);

		void		New(bool SubAccount);
		void		SetType(params object[] Args);
		void		Write();
		void		Delete(bool Mark);
		void		ClearDeleteMark();
		//properties
		string			Code
		{
			set; 
			get;
		}
		string			Description
		{
			set;
			get;
		}
		bool	IsCurrency
		{
			set;
			get;
		}
		bool	IsAmount
		{
			set;
			get;
		}
		bool	IsSingle
		{
			set;
			get;
		}
		bool	IsActive
		{
			set;
			get;
		}
	}
}
