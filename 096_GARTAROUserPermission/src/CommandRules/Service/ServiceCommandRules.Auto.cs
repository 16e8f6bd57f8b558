/*
 * Permission rules for service commands. Listing managers and listing roles are open to Superuser
 * or Leader, while the action and form templates are restricted to Superuser. Each class pairs a
 * switch on one access level with a LINQ scan over several, and the two must be edited together so
 * that group-scoped and global checks agree. Rules keep no state, and PermissionChecker fetches
 * them through CommandFactory.Get by operation name.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GARTARO.UserPermission.CommandRuleBase;
 
namespace GARTARO.UserPermission.CommandRules.Service
{

  #region ShowManagerList

  /// <summary>
  /// A Leader level anywhere in the list passes the list overload; for example, [Empl, Leader]
  /// gives true.
  /// </summary>
  [CommandRuleAttribute("ShowManagerList")]
  internal class ShowManagerListCommandRule : CommandRule
  {
    public override string Description
    {
      get { return string.Format("Показать список управляющих"); }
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
      return (roles.Contains(CommandUserRole.Superuser)||roles.Contains(CommandUserRole.Leader));
    }
  }


  #endregion


  #region ActionTemplateCommandRule

  /// <summary>
  /// This rule is tagged with the key ServiceActionTemplate, which is not the class name.
  /// </summary>
  [CommandRuleAttribute("ServiceActionTemplate")]
  internal class ActionTemplateCommandRule : CommandRule
  {
    public override string Description
    {
      get { return string.Format("Шаблон нового мероприятия"); }
    }

    public override string WarningMessage
    {
      get
      {
        return base.WarningMessage;
      }
    }

    /// <summary>
    /// Superuser only; a Leader level falls to the default branch and returns false.
    /// </summary>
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
      // Any int casts without error, so levels outside the enum just fail to match; for example,
      // [Leader, Empl] gives false.
      ICollection<CommandUserRole> roles=accessLevels.Select(al=>(CommandUserRole)al).ToList();
      return roles.Contains(CommandUserRole.Superuser);
    }
  }


  #endregion


  #region FormTemplateCommandRule

  /// <summary>
  /// Tagged ServiceFormTemplate, with the same Superuser-only rule as the action template.
  /// </summary>
  [CommandRuleAttribute("ServiceFormTemplate")]
  internal class FormTemplateCommandRule : CommandRule
  {
    public override string Description
    {
      get { return string.Format("Шаблон нового документа"); }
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
      ICollection<CommandUserRole> roles=accessLevels.Select(al=>(CommandUserRole)al).ToList();
      return roles.Contains(CommandUserRole.Superuser);
    }
  }


  #endregion


  #region ShowRolesList

  /// <summary>
  /// Open to Superuser and Leader, the same as the manager list.
  /// </summary>
  [CommandRuleAttribute("ShowRolesList")]
  internal class ShowRolesListCommandRule : CommandRule
  {
    public override string Description
    {
      get { return string.Format("Показать список ролей"); }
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
      // The || short-circuits, so a list that already contains Superuser skips the Leader scan.
      return (roles.Contains(CommandUserRole.Superuser)||roles.Contains(CommandUserRole.Leader));
    }
  }


  #endregion

}
