/*
 * Contract for a totals object. PeriodD sets a period and UseSubconto sets subconto filters.
 * DoQuery runs the query, the Select and Get methods walk the selections, and IDB, ICB, FDB and
 * FCB read the results. Server1CBase.CreateBookkeepingTotals returns one wrapping the host's
 * BookkeepingTotals object.
 */
using System;

namespace GALRIRIX.Interop.Application1C.Interfaces
{
	/// <summary>
	/// Summary description for IBookkeepingTotals.
	/// </summary>
	public interface IBookkeepingTotals
	{
		IAccount Account
		{
			get;
		}
		void			PeriodD			(DateTime start,DateTime end);
		void			UseSubconto		(ISubcontoKind subcontoKind);
		void			UseSubconto		(string IdentifierSubcontoKind); 
		void			UseSubconto		(string SubcontoKind, string Subconto, int FilterType, bool ShowGroupItogi); 
		double			Calculate		();
		double			DoQuery			();
		double			DoQuery			(DateTime start,DateTime end);
		/// <summary>
		/// Unlike the other two DoQuery overloads, this one takes an account code and returns bool
		/// instead of a double.
		/// </summary>
		bool			DoQuery			(DateTime start,DateTime end, string CodeAccount);
		void			SelectSubconto	();
		void			SelectSubconto  (int index, string identifier);
		void			SelectSubconto	(object o, string identifier);
		bool			GetSubconto		();
		bool			GetSubconto		(int index);
		bool			GetSubconto		(int index, Interfaces.IReference SubcontoValue);
		string			SubcontoPresentation();
		string			SubcontoPresentation(int Id);
		double			IDB				(string account);
		double			ICB				(string account);
		double			FDB				(string account);
		double			FCB				(string account);
		/// <summary>
		/// Parameterless forms of IDB, ICB, FDB and FCB, next to the overloads above that take an
		/// account string.
		/// </summary>
		double			IDB				();
		double			ICB				();
		double			FDB				();
		double			FCB				();
		double			SelectAccounts	();
		bool			SelectCurrencies();
		bool			GetAccount		();
		double			GetAccount		(string account);
		bool			GetAccount		(int id, string account);
		ISubconto		Subconto		();
		void			IncludeSubAccounts(int flag);
		bool			GetCurrency		();
		object			Currency		{get;}
	}
}
