/*
 * Limits registering a new arbitration manager to the Superuser role alone. Leader and Empl,
 * admitted by many neighbouring rules, are refused here along with None, Guest and NoAccess. Both
 * IsAvailable overloads check for Superuser only.
 */
using GARTARO.Domain;
using GARTARO.UserPermission.CommandRuleBase;
using System;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.UserPermission.CommandRules.Manager
{
    /// <summary>
    /// Класс-комманда проверки доступности действия с командой "1. Зарегистрировать нового арбитражного управляющего"
    /// </summary>
    [CommandRule("CreateNewManager")]
    class CreateNewManagerCommandRule : CommandRule
    {
        public override string Description
        {
            get { return String.Format("Зарегистрировать нового арбитражного управляющего"); }
        }

        public override string WarningMessage
        {
            get{return base.WarningMessage;}
        }

        public override bool IsAvailable(int accessLevel)
        {
            // Levels that match no named role reach the default branch and return false.
            var userRole = (CommandUserRole)accessLevel;
            switch (userRole)
            {
                case CommandUserRole.None:      return false;
                case CommandUserRole.Superuser: return true;
                case CommandUserRole.Leader:    return false;
                case CommandUserRole.Empl:      return false;
                case CommandUserRole.Guest:     return false;
                case CommandUserRole.NoAccess:  return false;
                default:                        return false;
            }
        }

        public override bool IsAvailable(IList<int> accessLevels)
        {
            // The list passes only if Superuser appears. For example, Leader plus Superuser gives
            // true, and Leader plus Empl gives false.
            var availableUserRoles = accessLevels.Select(al => (CommandUserRole)al).ToList();

            return availableUserRoles.Contains(CommandUserRole.Superuser);
        }
    }
}
