/*
 * Numbered user roles, running from None at zero to NoAccess.
 */
namespace GARTARO.UserPermission.CommandRuleBase
{
    internal enum CommandUserRole
    {
        None = 0,
        Superuser = 1,
        Leader = 2,
        Empl = 3,
        Guest = 4,
        NoAccess = 5
    }
}
