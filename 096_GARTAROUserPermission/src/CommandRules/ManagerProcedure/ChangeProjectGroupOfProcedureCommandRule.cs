/*
 * Lets only Superuser and Leader change the working group of a procedure. Empl is refused here,
 * unlike the rule for registering a procedure, as are None, Guest, NoAccess and unknown levels.
 * Only the single-level overload is overridden.
 */
using GARTARO.Domain;
using GARTARO.UserPermission.CommandRuleBase;
using System;

namespace GARTARO.UserPermission.CommandRules.ManagerProcedure
{
    [CommandRule("ChangeProjectGroupOfProcedure")]
    class ChangeProjectGroupOfProcedureCommandRule : CommandRule
    {
        public override string Description
        {
            get { return String.Format("Изменить рабочую группу для процедуры"); }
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
            // An integer outside the named roles still casts without error and is then refused by
            // default.
            var userRole = (CommandUserRole)accessLevel;
            switch (userRole)
            {
                case CommandUserRole.None:      return false;
                case CommandUserRole.Superuser: return true;
                case CommandUserRole.Leader:    return true;
                case CommandUserRole.Empl:      return false;
                case CommandUserRole.Guest:     return false;
                case CommandUserRole.NoAccess:  return false;
                default:                        return false;
            }
        }
    }
}
