/*
 * Grants scheduling a new creditors' committee meeting to the Superuser, Leader and Empl roles and
 * refuses every other role. One IsAvailable overload judges a single access level and the other
 * judges a list of levels. Both overloads encode the same three-role rule, so changing who may act
 * means editing both.
 */
using GARTARO.Domain;
using GARTARO.UserPermission.CommandRuleBase;
using System;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.UserPermission.CommandRules.CreditorMeeting
{
    /// <summary>
    /// Класс-комманда проверки доступности действия с командой "1001. Назначить новое собрание комитета кредиторов"
    ///  
    /// Проверка такова: 
    ///     доступна superuser, leader, empl        
    /// </summary>
    [CommandRule("CreateNewCommMeeting")]
    class CreateNewCommMeetingCommandRule : CommandRule
    {
        public override string Description
        {
            get { return String.Format("Назначить новое собрание комитета кредиторов"); }
        }

        public override string WarningMessage
        {
            get{return base.WarningMessage;}
        }

        public override bool IsAvailable(int accessLevel)
        {
            // The cast does not check the integer, so a level that matches no named role reaches
            // the default branch and is refused.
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
            // The result is true if any level is one of the three roles. For example, Guest plus
            // Empl gives true, and an empty list gives false.
            var availableUserRoles = accessLevels.Select(al => (CommandUserRole)al).ToList();

            return
                availableUserRoles.Contains(CommandUserRole.Superuser) ||
                availableUserRoles.Contains(CommandUserRole.Leader) ||
                availableUserRoles.Contains(CommandUserRole.Empl);
        }
    }
}
