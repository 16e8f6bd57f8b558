/*
 * Permission rule for the DeleteUser command, restricted to the Superuser level in both the
 * single-level and list checks.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GARTARO.UserPermission.CommandRuleBase;
 
namespace GARTARO.UserPermission.CommandRules.User
{

  #region DeleteUser

  [CommandRuleAttribute("DeleteUser")]
  internal class DeleteUserCommandRule : CommandRule
  {
    public override string Description
    {
      get { return string.Format("Удаление пользователя"); }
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
          return true;
        default:
          return false;
      }
    }

    public override bool IsAvailable(IList<int> accessLevels)
    {
      // Any Superuser level in the list is enough; for example, [Empl, Superuser] gives true, an
      // empty list gives false, and a null list makes Select throw.
      ICollection<CommandUserRole> roles=accessLevels.Select(al=>(CommandUserRole)al).ToList();
      return roles.Contains(CommandUserRole.Superuser);
    }
  }


  #endregion

}
