/*
 * Six implicit values, from None at zero to Other at five.
 */
namespace OBVEVO.Domain.ManagerProcedure
{
	public enum Definition
	{
		None,
		Agreement,
		Refusion,
		Satisfaction,
		NoFunds,
		Other
	}
}
