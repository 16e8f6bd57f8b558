/*
 * A chart-of-accounts wrapper whose behaviour comes entirely from BaseObject.
 */
namespace GALRIRIX.Interop.Application1C.Objects
{
	internal class ChartOfAccounts : BaseObject, Interfaces.IChartOfAccounts
	{
		#region Constructor
		public ChartOfAccounts(object parent)
			: base(parent)
		{

		}
		#endregion Constructor
	}
}
