/*
 * Contract for an accounting operation and its entries. Header values such as date, sum and
 * description are properties. Entries are selected and walked with SelectEntries and GetEntry or
 * reached by number, and NewEntry, NewCorrespondence, Write and WriteEntries create and store
 * them. Server1CBase.CreateOperation returns one wrapping the host's Operation object.
 */
using System;

namespace GALRIRIX.Interop.Application1C.Interfaces
{
	/// <summary>
	/// Summary description for IOperation.
	/// </summary>
	public interface IOperation
	{
		DateTime				OperDate
		{
			get;
			set;
		}
		double					OperSum
		{
			get;
			set;
		}
		IDocument				Document
		{
			get;
		}
		double					Sum
		{
			get;
			set;
		}
		IReference				Currency
		{
			get;
			set;
		}
		double					CurSum
		{
			get;
			set;
		}
		double					Amount
		{
			get;
			set;
		}
		/// <summary>
		/// Debit and Credit each give an IDebitCredit, which exposes that side's account and its
		/// subconto by index.
		/// </summary>
		IDebitCredit			Debit
		{
			get;
		}
		IDebitCredit			Credit
		{
			get;
		}
		string					Description
		{
			get;
			set;
		}
		bool					SelectOpers					(DateTime DateStart, DateTime DateEnd);
		/// <summary>
		/// Methods taking params object[] pass an argument list whose count and types the compiler
		/// does not check.
		/// </summary>
		bool					SelectOpersAndEntries		(params object[] args);
		void					UseSubconto					(ISubcontoKind SubkontoKind, ISubconto Subconto);
		void					UseCorSubconto				(ISubcontoKind SubkontoKind, ISubconto Subconto);
		bool					SelectByValue				(params object[] args);
		bool					GetOper						();
		bool					FindOper					(IDocument Document);
		bool					SelectEntries				();
		bool					GetEntry					();
		bool					EntrySelected				();
		int						EntriesCount				();
		bool					GetEntryByNumber			(params object[] args);
		/// <summary>
		/// Entry returns the same IOperation contract, so an entry is handled through the members
		/// of an operation.
		/// </summary>
		IOperation				Entry						(params object[] args);
		int						EntryNumber					();
		IChartOfAccounts		ChartOfAccounts				();
		int						CorrespondenceNumber		();
		bool					ComplexEntry				();
		int						DocLineNum					();
		string					EntryPresentation			(int Flag);
		string					SubcontoPresentation		();
		void					SetType						(params object[] args);
		void					New							();
		void					WriteEntries				();
		void					Write						();
		void					Delete						(int Flag);
		bool					DeleteMark					();
		void					ClearDeleteMark				();
		string					GetTime						();
		void					SetTime						(params object[] args);
		IDocument				GetDocument					();
		bool					EntriesOn					(int Flag);
		void					NewEntry					();
		void					NewCorrespondence			();
		bool					CheckEntry					();
		void					DeleteEntry					();
		object					GetAttrib					(string Name);

	}
}
