/*
 * Within a transaction, returns the resolved item from an old item and a merged one.
 */
using OBVEVO.Common.CS.BLL;

namespace GALRIRIX.Economic.Import
{
	public interface IResolver
	{
		IEconomicItem ResolveMerge(ITransaction t, IEconomicItem old, IEconomicItem merged);
	}
}
