/*
 * Decides who may schedule a new meeting of the debtor's workers, allowing Superuser, Leader and
 * Empl only. The single-level switch returns false for None, Guest, NoAccess and unknown levels.
 * The list overload returns true when at least one allowed role appears, so the two overloads must
 * list the same roles.
 */
using GARTARO.Domain;
using GARTARO.UserPermission.CommandRuleBase;
using System;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.UserPermission.CommandRules.CreditorMeeting
{
    /// <summary>
    /// Класс-комманда проверки доступности действия с командой "Назначить новое собрание работников должника"
    ///  
    /// Проверка такова: 
    ///     доступна superuser, leader, empl        
    /// </summary>
    [CommandRule("CreateNewWorkerMeeting")]
    class CreateNewWorkerMeetingCommandRule : CommandRule
    {
        public override string Description
        {
            get { return String.Format("Назначить новое собрание работников должника"); }
        }

        public override string WarningMessage
        {
            get{return base.WarningMessage;}
        }

        public override bool IsAvailable(int accessLevel)
        {
            // The cast does not validate the integer, and out-of-range levels fall through to the
            // default false.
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
            // The list is projected to roles first. An empty list yields false, while Guest with
            // Superuser yields true.
            var availableUserRoles = accessLevels.Select(al => (CommandUserRole)al).ToList();

            return
                availableUserRoles.Contains(CommandUserRole.Superuser) ||
                availableUserRoles.Contains(CommandUserRole.Leader) ||
                availableUserRoles.Contains(CommandUserRole.Empl);
        }
    }
}
