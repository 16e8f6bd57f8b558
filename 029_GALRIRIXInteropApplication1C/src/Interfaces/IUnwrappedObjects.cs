namespace GALRIRIX.Interop.Application1C.Interfaces
{
	/// <summary>
	/// Platform objects that IServer1C and IAccount name. Only IChartOfAccounts is wrapped (by
	/// ChartOfAccounts); the others are created nowhere, so they carry no members of their own.
	/// </summary>
	public interface IChartOfAccounts : IBaseObject {}
	public interface ICalcJournal : IBaseObject {}
	public interface ICalculationGroup : IBaseObject {}
	public interface ICalculationKind : IBaseObject {}
	public interface ICalendar : IBaseObject {}
	public interface IPeriodic : IBaseObject {}
	public interface IPicture : IBaseObject {}
	public interface IRegister : IBaseObject {}
	public interface ITable : IBaseObject {}
	public interface IText : IBaseObject {}
	public interface IValueList : IBaseObject {}
	public interface IValueTable : IBaseObject {}
}
