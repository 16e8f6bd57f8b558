/*
 * Defines permission rules for project-group and user-administration commands. Each rule is a
 * CommandRule subclass tagged with a command name through CommandRuleAttribute. Every rule answers
 * two questions: can one access level run the command, and can any level in a list run it.
 * PermissionChecker gets a rule with CommandFactory.Get(operation). For group-scoped checks it
 * passes one role level, and for global checks it passes all of the user's role levels. Rules keep
 * no state, so each answer depends only on the levels passed in.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GARTARO.UserPermission.CommandRuleBase;
 
namespace GARTARO.UserPermission.CommandRules
{

  #region CreateNewProjectGroup

  /// <summary>
  /// Allowed only for Superuser; Leader and every other level are refused by both overloads.
  /// </summary>
  [CommandRuleAttribute("CreateNewProjectGroup")]
  internal class CreateNewProjectGroupCommandRule : CommandRule
  {
    public override string Description
    {
      // The format string has no placeholders, so the text comes back as written; a literal brace
      // in it would make string.Format throw FormatException.
      get { return string.Format("Создать новую рабочую группу"); }
    }

    public override string WarningMessage
    {
      get
      {
        return base.WarningMessage;
      }
    }

    /// <summary>
    /// PermissionChecker calls this with a single level: the user's Superuser role if one exists,
    /// otherwise the role held in the current group.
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
      // Each int is cast to the enum with no range check, so an unknown level simply matches
      // nothing; an empty list yields false, and a null list makes Select throw
      // ArgumentNullException.
      ICollection<CommandUserRole> roles=accessLevels.Select(al=>(CommandUserRole)al).ToList();
      return roles.Contains(CommandUserRole.Superuser);
    }
  }


  #endregion


  #region DeleteProjectGroup

  [CommandRuleAttribute("DeleteProjectGroup")]
  internal class DeleteProjectGroupCommandRule : CommandRule
  {
    public override string Description
    {
      get { return string.Format("Удалить рабочую группу"); }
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


  #region ShowProjectGroupList

  /// <summary>
  /// Leader is allowed here as well as Superuser; there is no WarningMessage override, so the base
  /// value is used.
  /// </summary>
  [CommandRuleAttribute("ShowProjectGroupList")]
  internal class ShowProjectGroupListCommandRule : CommandRule
  {
    public override string Description
    {
      get { return string.Format("Показать список рабочих групп"); }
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
      // True if any level in the list qualifies; for example, [Leader, Empl] gives true here,
      // while the same list gives false for CreateNewProjectGroup.
      return (roles.Contains(CommandUserRole.Superuser)||roles.Contains(CommandUserRole.Leader));
    }
  }


  #endregion


  #region UpdateProjectGroup

  /// <summary>
  /// Only the single-level overload is overridden, so list-based checks use CommandRule's own
  /// IsAvailable(IList&lt;int&gt;) rather than the Superuser-or-Leader switch below.
  /// </summary>
  [CommandRuleAttribute("UpdateProjectGroup")]
  internal class UpdateProjectGroupCommandRule : CommandRule
  {
    public override string Description
    {
      get { return string.Format("Изменить данные рабочей группы"); }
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
  }


  #endregion


  #region CreateNewUser

  [CommandRuleAttribute("CreateNewUser")]
  internal class CreateNewUserCommandRule : CommandRule
  {
    public override string Description
    {
      get { return string.Format("Создание нового пользователя"); }
    }

    public override string WarningMessage
    {
      get
      {
        return base.WarningMessage;
      }
    }

    /// <summary>
    /// This is the same Superuser-or-Leader rule as group listing, so a user whose only level is
    /// Empl gets false.
    /// </summary>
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


  #region ShowUserList

  [CommandRuleAttribute("ShowUserList")]
  internal class ShowUserListCommandRule : CommandRule
  {
    public override string Description
    {
      get { return string.Format("Показать список пользователей"); }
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

    /// <summary>
    /// Mirrors the single-level switch, so a Superuser or Leader role in any group is enough to
    /// pass the global check.
    /// </summary>
    public override bool IsAvailable(IList<int> accessLevels)
    {
      List<CommandUserRole> roles=accessLevels.Select(al=>(CommandUserRole)al).ToList();
      return (roles.Contains(CommandUserRole.Superuser)||roles.Contains(CommandUserRole.Leader));
    }
  }


  #endregion

}
