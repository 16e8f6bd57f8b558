/*
 * Definition and Resolution take zero and one implicitly, and Honor is explicitly two.
 */
namespace OBVEVO.Domain.ManagerProcedure
{
	public enum CourtAct
	{
		Definition,
		Resolution,
		Honor = 2
	}
}
