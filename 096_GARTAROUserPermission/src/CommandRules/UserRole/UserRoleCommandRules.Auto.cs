/*
 * Permission rule for changing a user's role, allowed for the Superuser and Leader levels in both
 * the single-level and list checks.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GARTARO.UserPermission.CommandRuleBase;
 
namespace GARTARO.UserPermission.CommandRules.UserRole
{

  #region ChangeUserRole

  [CommandRuleAttribute("ChangeUserRole")]
  internal class ChangeUserRoleCommandRule : CommandRule
  {
    public override string Description
    {
      get { return string.Format("Изменить роль пользователя"); }
    }

    public override string WarningMessage
    {
      get
      {
        return base.WarningMessage;
      }
    }

    public override bool IsAvailable(int accessLevel)
    {
      switch (accessLevel)
      {
        case (int)CommandUserRole.Superuser:
        case (int)CommandUserRole.Leader:
          return true;
        default:
          return false;
      }
    }

    public override bool IsAvailable(IList<int> accessLevels)
    {
      List<CommandUserRole> roles=accessLevels.Select(al=>(CommandUserRole)al).ToList();
      // [Empl] alone gives false; adding a Leader level from any group, as in [Empl, Leader],
      // makes the global check true.
      return (roles.Contains(CommandUserRole.Superuser)||roles.Contains(CommandUserRole.Leader));
    }
  }


  #endregion

}
