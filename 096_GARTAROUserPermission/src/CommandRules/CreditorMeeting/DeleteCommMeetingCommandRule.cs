/*
 * Controls who may cancel a creditors' committee session. Superuser, Leader and Empl are allowed,
 * and all other roles are refused. The same three-role rule appears in both IsAvailable overloads,
 * one for a single level and one for several.
 */
using GARTARO.Domain;
using GARTARO.UserPermission.CommandRuleBase;
using System;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.UserPermission.CommandRules.CreditorMeeting
{
    [CommandRule("DeleteCommMeeting")]
    class DeleteCommMeetingCommandRule : CommandRule
    {
        public override string Description
        {
            get { return String.Format("Отмена заседания комитета кредиторов"); }
        }

        public override string WarningMessage
        {
            get{return base.WarningMessage;}
        }

        public override bool IsAvailable(int accessLevel)
        {
            // Levels not covered by a named case, including negative ones, end in the default
            // branch and return false.
            var userRole = (CommandUserRole)accessLevel;
            switch (userRole)
            {
                case CommandUserRole.None:      return false;
                case CommandUserRole.Guest:     return false;
                case CommandUserRole.NoAccess:  return false;
                case CommandUserRole.Superuser: return true;
                case CommandUserRole.Leader:    return true;
                case CommandUserRole.Empl:      return true;
                default: return false;
            }
        }

        public override bool IsAvailable(IList<int> accessLevels)
        {
            // At least one permitted role must be present, e.g. Empl alone passes and an empty
            // list fails.
            var availableUserRoles = accessLevels.Select(al => (CommandUserRole)al).ToList();

            return
                availableUserRoles.Contains(CommandUserRole.Superuser) ||
                availableUserRoles.Contains(CommandUserRole.Leader) ||
                availableUserRoles.Contains(CommandUserRole.Empl);
        }
    }
}
