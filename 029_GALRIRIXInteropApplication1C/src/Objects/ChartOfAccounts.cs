/*
 * Holds a late-bound chart value; adds nothing to BaseObject's forwarding.
 */
using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.Interop.Application1C.Objects {
	class ChartOfAccounts :BaseObject,IChartOfAccounts
	{
		public ChartOfAccounts(object parent):base(parent) {}
	}
}
