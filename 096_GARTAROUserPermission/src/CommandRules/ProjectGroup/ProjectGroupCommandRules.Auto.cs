/*
 * Permission rule for the UseProjectGroup command, allowed for the Superuser and Leader levels.
 */
using GARTARO.UserPermission.CommandRuleBase;
 
namespace GARTARO.UserPermission.CommandRules.ProjectGroup
{
  #region UseProjectGroup

  [CommandRuleAttribute("UseProjectGroup")]
  internal class UseProjectGroupByUserCommandRule : CommandRule
  {
    public override string Description
    {
      get { return string.Format("Использовать рабочую группу"); }
    }

    public override string WarningMessage
    {
      get
      {
        return base.WarningMessage;
      }
    }

    /// <summary>
    /// Only the single-level overload is overridden; list-based checks fall back to CommandRule's
    /// own IsAvailable(IList&lt;int&gt;).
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
  }


  #endregion

}
