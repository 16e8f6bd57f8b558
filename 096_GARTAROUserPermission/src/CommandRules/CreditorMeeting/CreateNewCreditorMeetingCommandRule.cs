/*
 * Grants scheduling a new creditors' meeting to Superuser, Leader and Empl and denies None, Guest,
 * NoAccess and any unlisted level. The single-level switch and the list check express the same
 * rule in two forms. They must be kept in step when the allowed roles change.
 */
using GARTARO.Domain;
using GARTARO.UserPermission.CommandRuleBase;
using System;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.UserPermission.CommandRules.CreditorMeeting
{
    /// <summary>
    /// Класс-комманда проверки доступности действия с командой "Назначить новое собрание кредиторов"
    ///  
    /// Проверка такова: 
    ///     доступна superuser, leader, empl        
    /// </summary>
    [CommandRule("CreateNewCreditorMeeting")]
    class CreateNewCreditorMeetingCommandRule : CommandRule
    {
        public override string Description
        {
            // String.Format receives no arguments and the text holds no braces, so the caption is
            // returned unchanged.
            get { return String.Format("Назначить новое собрание кредиторов"); }
        }

        public override string WarningMessage
        {
            get{return base.WarningMessage;}
        }

        public override bool IsAvailable(int accessLevel)
        {
            // The enum cast accepts any integer, and values without a case fall to default and
            // return false.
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
            // A null list makes Select throw ArgumentNullException. Duplicate levels change
            // nothing, since only membership is tested.
            var availableUserRoles = accessLevels.Select(al => (CommandUserRole)al).ToList();

            return
                availableUserRoles.Contains(CommandUserRole.Superuser) ||
                availableUserRoles.Contains(CommandUserRole.Leader) ||
                availableUserRoles.Contains(CommandUserRole.Empl);
        }
    }
}
