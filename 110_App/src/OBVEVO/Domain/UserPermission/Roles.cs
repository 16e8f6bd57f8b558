/*
 * Six implicit roles, from None at zero through NoAccess at five.
 */
namespace OBVEVO.Domain.UserPermission
{
	public enum Roles
	{
		None,
		Superuser,
		Leader,
		Employer,
		Guest,
		NoAccess
	}
}
