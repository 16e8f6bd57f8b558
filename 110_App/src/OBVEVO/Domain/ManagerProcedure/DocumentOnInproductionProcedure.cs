/*
 * Aforemention is -1, so Solution, Definition and Resolution follow as zero, one and two.
 */
namespace OBVEVO.Domain.ManagerProcedure
{
	public enum DocumentOnInproductionProcedure
	{
		Aforemention = -1,
		Solution,
		Definition,
		Resolution
	}
}
