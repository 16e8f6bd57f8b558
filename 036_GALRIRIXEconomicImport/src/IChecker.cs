/*
 * Checks an economic item and adds any warnings to the caller's list.
 */
using System.Collections;

namespace GALRIRIX.Economic.Import
{
	public interface IChecker
	{
		void Check(IEconomicItem em, ref ArrayList warnings);
	}
}
