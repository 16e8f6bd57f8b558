/*
 * Decides who may schedule a new meeting of construction participants. The rule admits Superuser,
 * Leader and Empl and rejects the rest. Each role is tested on its own in the single-level
 * overload. The list overload passes as soon as one permitted role is present, so both must change
 * together.
 */
using GARTARO.Domain;
using GARTARO.UserPermission.CommandRuleBase;
using System;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.UserPermission.CommandRules.CreditorMeeting
{
    /// <summary>
    /// Класс-комманда проверки доступности действия с командой "Назначить новое собрание участников строительства"
    ///  
    /// Проверка такова: 
    ///     доступна superuser, leader, empl        
    /// </summary>
    [CommandRule("CreateNewDeveloperMeeting")]
    class CreateNewDeveloperMeetingCommandRule : CommandRule
    {
        public override string Description
        {
            get { return String.Format("Назначить новое собрание участников строительства"); }
        }

        public override string WarningMessage
        {
            get{return base.WarningMessage;}
        }

        public override bool IsAvailable(int accessLevel)
        {
            // The integer is reinterpreted as CommandUserRole without validation, so unknown
            // values are handled only by the default branch.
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
            // Roles are checked by membership: a list such as NoAccess and Leader is allowed
            // because Leader is present.
            var availableUserRoles = accessLevels.Select(al => (CommandUserRole)al).ToList();

            return
                availableUserRoles.Contains(CommandUserRole.Superuser) ||
                availableUserRoles.Contains(CommandUserRole.Leader) ||
                availableUserRoles.Contains(CommandUserRole.Empl);
        }
    }
}
