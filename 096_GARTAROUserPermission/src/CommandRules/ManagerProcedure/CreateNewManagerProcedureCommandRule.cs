/*
 * Controls who may register a procedure, admitting Superuser, Leader and Empl and refusing every
 * other role. A single access level goes through the switch. A list of levels passes when any of
 * the three roles is present, so both overloads must change together.
 */
using GARTARO.Domain;
using GARTARO.UserPermission.CommandRuleBase;
using System;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.UserPermission.CommandRules.ManagerProcedure
{
    [CommandRule("CreateNewManagerProcedure")]
    class CreateNewManagerProcedureCommandRule : CommandRule
    {
        public override string Description
        {
            get { return String.Format("Зарегистрировать процедуру"); }
        }

        public override string WarningMessage
        {
            get{return base.WarningMessage;}
        }

        public override bool IsAvailable(int accessLevel)
        {
            // Unlisted integers survive the cast and end in the default false.
            var userRole = (CommandUserRole)accessLevel;
            switch (userRole)
            {
                case CommandUserRole.None:      return false;
                case CommandUserRole.Superuser: return true;
                case CommandUserRole.Leader:    return true;
                case CommandUserRole.Empl:      return true;
                case CommandUserRole.Guest:     return false;
                case CommandUserRole.NoAccess:  return false;
                default:                        return false;
            }
        }

        public override bool IsAvailable(IList<int> accessLevels)
        {
            // For example, Guest and Leader passes because Leader is present, while an empty list
            // returns false.
            var availableUserRoles = accessLevels.Select(al => (CommandUserRole)al).ToList();

            return
                availableUserRoles.Contains(CommandUserRole.Superuser) ||
                availableUserRoles.Contains(CommandUserRole.Leader)    ||
                availableUserRoles.Contains(CommandUserRole.Empl);
        }
    }
}
