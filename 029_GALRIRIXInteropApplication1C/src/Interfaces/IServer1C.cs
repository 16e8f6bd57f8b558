/*
 * Entry-point contract for a 1C:Enterprise host. Initialize connects, the Create methods return
 * typed wrappers, and EvalExpr and ExecuteBatch run host code given as strings. It is IDisposable;
 * Server1CBase implements it, and its subclasses supply the connection details.
 */
using System;

namespace GALRIRIX.Interop.Application1C.Interfaces
{
	/// <summary>
	/// Summary description for IServer1C.
	/// </summary>
	public interface IServer1C:IDisposable
	{
		ISubcontoKinds	SubcontoKinds
		{
			get;
		}
		IEnum			Enum				(string name);
		bool			Initialize			(bool ShowSplash);
		/// <summary>
		/// Server1CBase implements this with Initialize(string ConnectionString), which connects
		/// with the splash hidden and Monopoly set.
		/// </summary>
		bool			Initialize			(string PathDataBase);
		IAccount		CreateAccount		();
		IBookkeepingTotals	CreateBookkeepingTotals();
		ICalcJournal	CreateCalcJournal	();
		ICalculationGroup CreateCalculationGroup();
		ICalculationKind CreateCalculationKind();
		ICalendar		CreateCalendar		();
		IChartOfAccounts CreateChartOfAccounts();
		IConst			CreateConst			();
		IDocument		CreateDocument		();
		IEnum			CreateEnum			();
		IEnum			CreateEnum			(string name);
		IOperation		CreateOperation		();
		IPeriodic		CreatePeriodic		();
		IPicture		CreatePicture		();
		IQuery			CreateQuery			();
		IReference		CreateReference		();
		IReference		CreateReference		(string name);
		IRegister		CreateRegister		();
		ISubcontoKind	CreateSubcontoKind	();
		ITable			CreateTable			();
		IText			CreateText			();
		IValueList		CreateValueList		();
		IValueTable		CreateValueTable	();
		IMetadata		CreateMetadata	();
		object			EvalExpr		(string programm);
		bool			ExecuteBatch	(string programm);
		DateTime		MinDate			();
		DateTime		EndOfCalculatedPeriodBT			();
		object			GetEmptyValue	();
		object			GetEmptyValue	(object Obj);
		object			GetEmptyValue	(string IdentifierObj);
	}
}
