/*
 * COM-visible enum of five members, Value0 through Value4, numbered 0 to 4.
 */
using System.Runtime.InteropServices;

namespace DataSync
{
	[ComVisible(true)]
	public enum CounterpartyKind
	{
		Value0,
		Value1,
		Value2,
		Value3,
		Value4
	}
}
