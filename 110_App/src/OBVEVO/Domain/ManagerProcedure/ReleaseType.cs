/*
 * Accepted is zero and NotAccepted is one, by declaration order.
 */
namespace OBVEVO.Domain.ManagerProcedure
{
	public enum ReleaseType
	{
		Accepted,
		NotAccepted
	}
}
